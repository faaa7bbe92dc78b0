Option Compare Text
Option Explicit On

Imports log4net
Imports System.Xml.Linq
Imports System.Xml
Imports IXML = PrileTix.Contracts.ICore.IXML

Partial Public Class Core
    Partial Public Class CoreXML
        Implements IXML

        Public Sub New()
        End Sub


        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = LogManager.GetLogger(GetType(CoreXML))

        ''' <summary>
        ''' Untergeordnetes Element namentlich zurückliefern
        ''' </summary>
        ''' <param name="Parent"></param>
        ''' <param name="sNodeName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ChildNodeByName(ByRef Parent As XElement, ByRef sNodeName As String) As XElement Implements IXML.ChildNodeByName
            ' A plain string becomes an XName without a namespace, so an element in a namespace is
            ' found only when its name is given in {namespace}local form. Only the first matching
            ' child is returned.
            Try
                If Parent Is Nothing Then Return Nothing
                Return Parent.Element(sNodeName)
            Catch ex As Exception
                _log.Warn(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Text eines untergeordneten Knotens zurückliefern
        ''' </summary>
        ''' <param name="Parent">Elternknoten</param>
        ''' <param name="sChildName">Name des Kindknotens</param>
        ''' <param name="sDefaultValue">Wert, der geliefert werden soll, wenn kein Kindknoten mit der Bezeichnaung gefunden wurde</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ChildNodeText(ByRef Parent As XElement, ByVal sChildName As String, Optional ByVal sDefaultValue As String = "", Optional ByVal sLineFeed As String = vbCrLf) As String Implements IXML.ChildNodeText
            ' A missing child gives sDefaultValue, but a Nothing Parent throws inside and gives an
            ' empty string.
            Try
                Return NodeText(Parent.Element(sChildName),
                                sDefaultValue,
                                sLineFeed
                                )
            Catch ex As Exception
                _log.Warn(ex)
            End Try
            Return String.Empty
        End Function

        ''' <summary>
        ''' Text eines Knotens zurückliefern
        ''' </summary>
        ''' <param name="Node">Knoten das abgefragt werden soll</param>
        ''' <param name="sDefaultValue">Wert, der geliefert werden soll, wenn Knoten nicht gefunden wurde oder leerer Text war</param>
        ''' <param name="sLineFeed">Zeilenumbruch, der in den Ziel-Text übernommen werden soll</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function NodeText(ByRef Node As XElement,
                                 Optional ByRef sDefaultValue As String = "",
                                 Optional ByRef sLineFeed As String = vbCrLf
                                 ) As String Implements IXML.NodeText
            ' Value joins the text of all descendants, and empty text counts as missing. XML
            ' parsing turns line breaks into LF, so each LF is replaced by sLineFeed; with the
            ' default, a LF b becomes a CR LF b.
            Try
                Dim s As String = String.Empty
                If Node Is Nothing Then Return sDefaultValue
                s = Node.Value
                If s = String.Empty Then Return sDefaultValue
                Return Replace(s, Chr(10), sLineFeed)
            Catch ex As Exception
                _log.Warn(ex)
            End Try
            Return String.Empty
        End Function

        Public Function SiblingElem(currentElem As XElement, siblingElemName As String) As XElement Implements IXML.SiblingElem
            Try
                ' Returns the first element of that name under the same parent, which can be
                ' currentElem itself. A root element has no parent and yields Nothing.
                Return currentElem.Parent.Element(XName.Get(siblingElemName))
            Catch ex As Exception
                _log.Warn(ex)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Anzahl der Vorkommen eines Elements zurückliefern
        ''' </summary>
        ''' <param name="xDoc"></param>
        ''' <param name="countThisElem"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CountByName(ByVal xDoc As XDocument, ByVal countThisElem As String) As Long Implements IXML.CountByName
            ' ReadToFollowing matches the qualified name and also counts nested occurrences.
            ' Returning Nothing as Long gives 0, so a failure looks like no match.
            Try
                Dim count As Long = 0

                Using rdr As XmlReader = xDoc.CreateReader()
                    While rdr.ReadToFollowing(countThisElem)
                        count += 1
                    End While
                End Using
                Return count
            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Anzahl der Vorkommen mehrerer Elemente zurückliefern
        ''' </summary>
        ''' <param name="xDoc"></param>
        ''' <param name="countThisElems"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CountByName(ByVal xDoc As XDocument, ByVal ParamArray countThisElems() As String) As Long Implements IXML.CountByName
            Try
                Dim count As Long = 0

                Using rdr As XmlReader = xDoc.CreateReader()
                    While rdr.Read()
                        ' Matches LocalName only, ignoring prefix and namespace.
                        ' Enumerable.Contains compares ordinally, so case matters here despite
                        ' Option Compare Text.
                        If rdr.NodeType = XmlNodeType.Element AndAlso countThisElems.Contains(rdr.LocalName) Then
                            count += 1
                        End If

                    End While
                End Using
                Return count
            Catch
            End Try
            Return Nothing
        End Function


        ''' <summary>
        ''' Anzahl der Vorkommen eines direkten Kindelements zurückliefern
        ''' </summary>
        ''' <param name="xDoc"></param>
        ''' <param name="parent"></param>
        ''' <param name="child"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function CountChildrenOf(ByVal xDoc As XDocument, ByVal parent As String, ByVal child As String) As Long Implements IXML.CountChildrenOf
            ' For each parent element, counts the first descendant named child and its following
            ' siblings of that name. Same-named elements nested below those are not counted.
            ' Failures give 0.
            Try
                Dim count As Long = 0

                Using rdr As XmlReader = xDoc.CreateReader()
                    While rdr.ReadToFollowing(parent)
                        If rdr.ReadToDescendant(child) Then
                            count += 1
                            While rdr.ReadToNextSibling(child)
                                count += 1
                            End While
                        End If
                    End While
                End Using
                Return count
            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Wert eines Attributs zurückliefern
        ''' </summary>
        ''' <param name="elem">Struktur-Element</param>
        ''' <param name="attribName">Name des gesuchten Attribut-Wertes</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AttributeValue(ByVal elem As XElement, ByVal attribName As String) As String Implements IXML.AttributeValue
            Return AttributeValue(elem, attribName, String.Empty)
        End Function

        ''' <summary>
        ''' Wert eines Attributs zurückliefern
        ''' </summary>
        ''' <param name="elem">Struktur-Element</param>
        ''' <param name="attribName">Name des gesuchten Attribut-Wertes</param>
        ''' <param name="defaultValue">Rückgabewert, falls das Attribut nicht gefunden wurde</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function AttributeValue(ByVal elem As XElement, ByVal attribName As String, ByVal defaultValue As String) As String Implements IXML.AttributeValue
            ' A missing element or attribute gives defaultValue; an exception gives an empty
            ' string.
            Try
                If elem Is Nothing Then Return defaultValue
                Dim attr As XAttribute = elem.Attribute(attribName)
                If attr Is Nothing Then Return defaultValue

                Return attr.Value
            Catch
                Return String.Empty
            End Try
        End Function

    End Class
End Class
