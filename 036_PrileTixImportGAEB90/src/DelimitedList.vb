Imports System.Security
Imports System.Xml.Linq
Imports PrileTix.Import.Contracts
Imports PrileTix.Contracts
Imports UIControls.Contracts
Imports System.Text
Imports log4net

''' <summary>
''' Backed by a VB Collection, so every index here is 1-based.
''' </summary>
Friend NotInheritable Class DelimitedList
    Implements ITextBuffer


#Region "Read Only Variables"
    '' <summary>
    '' Logger 
    '' </summary>
    Friend Shared Log As ILog = LogManager.GetLogger(GetType(DelimitedList))


#End Region

#Region "Variables"

    '' <summary>
    '' Contains the Identifier
    '' </summary>
    Private m_Identifier As Collection = New Collection()


    '' <summary>
    '' Contains the Delimiter must be only one character otherwise it don't work. IMPORTANT CASE SENSITIVE
    '' </summary>
    Private m_DelimiterChar As String = StringDecoder.ex(-2040207570)

    '' <summary>
    '' Contains the Open Character. IMPORTANT CASE SENSITIVE
    '' </summary>
    Private m_FigureOpenChar As String = String.Empty

    '' <summary>
    '' Contains the Close Character. IMPORTANT CASE SENSITIVE
    '' </summary>
    Private m_FigureCloseChar As String = String.Empty

    '' <summary>
    '' Adding only distinct value if false.
    '' </summary>
    Private m_AddIdenticalIdentifier As Boolean = True

    '' <summary>
    '' Trim the Value before Adding if true.
    '' </summary>
    Private m_IdentifierTrimmed As Boolean = False

#End Region

#Region "Properties"
    '' <summary>
    '' Gets the DelimiterChar
    '' </summary>
    Public Function DelimiterChars() As String
        Return Me.m_DelimiterChar
    End Function

    '' <summary>
    '' Sets the DelimiterChar
    '' </summary>
    Public Sub Append(ByVal value As String) Implements ITextBuffer.Append
        '' we only replace if the parameter is not empty
        If Not String.IsNullOrEmpty(value) Then
            Me.m_DelimiterChar = value
        End If

    End Sub
    '' <summary>
    '' Gets the FigureOpenChar
    '' </summary>
    Public Function StartDelimiter2() As String

        Return Me.m_FigureOpenChar
    End Function

    '' <summary>
    '' Sets the FigureOpenChar
    '' </summary>
    Public Sub StartDelimiter2(ByVal value As String)

        Me.m_FigureOpenChar = value
    End Sub
    '' <summary>
    '' Gets the FigureCloseChar
    '' </summary>
    Public Function EndDelimiter() As String

        Return Me.m_FigureCloseChar
    End Function

    '' <summary>
    '' Sets the FigureCloseChar
    '' </summary>
    Public Sub EndDelimiter(ByVal value As String)

        Me.m_FigureCloseChar = value
    End Sub
    '' <summary>
    '' Gets the SortedIdentifierString
    '' </summary>
    Public Function Label() As String Implements ITextBuffer.Label
        ' use case sensitive, we want to have full control when adding.

        Try
            Dim builder As StringBuilder = New StringBuilder()

            ' Every identifier gets the delimiter after it, including the last one. For example, A
            ' and B with delimiter d give "AdBd".
            For Each identifier As String In Me.m_Identifier
                builder.Append(identifier)
                builder.Append(Me.m_DelimiterChar)
            Next

            Return builder.ToString()


        Catch
            Throw
        End Try
    End Function

    '' <summary>
    '' Sets the SortedIdentifierString
    '' </summary>
    Public Sub Label(ByVal value As String) Implements ITextBuffer.Label
        Try
            Dim builder As StringBuilder = New StringBuilder()
            Dim insideFigure As Boolean = False

            ' The setter replaces the current content instead of adding to it.
            Clear()

            If Not String.IsNullOrEmpty(value) Then

                ' Each Char is compared as a one-character String. An empty open or close char
                ' therefore never matches.
                For Each character As String In value.ToList()

                    ' An open char only starts a figure when none is open, so a second open char
                    ' becomes plain text. A close char always ends the figure.
                    If character = Me.m_FigureOpenChar And Not insideFigure Then
                        builder.Append(character)
                        insideFigure = True
                    ElseIf character = Me.m_FigureCloseChar Then
                        builder.Append(character)
                        insideFigure = False
                    ElseIf character = Me.m_DelimiterChar And Not insideFigure Then
                        Me.Insert(builder.ToString())

                        builder.Clear()
                    Else
                        builder.Append(character)
                    End If
                Next

                '' add the last one
                Me.Insert(builder.ToString())
            End If

        Catch
            Throw
        End Try
    End Sub
    '' <summary>
    '' Gets the Number of Identifiers found
    '' </summary>
    Public Function IdentifierCount() As Integer Implements ITextBuffer.Count

        Return Me.m_Identifier.Count
    End Function

#End Region

#Region "Methods"


    ''' <summary>
    ''' gets the Value of Indentifier on Position as String
    ''' </summary>
    Public Function GetItem(ByVal index As Integer) As String Implements ITextBuffer.GetItem
        Try

            ' The index is 1-based. An index outside 1 to Count throws.
            Return Me.m_Identifier(index).ToString()

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' checks whether to find Value in current Collection of Indentifier
    ''' </summary>
    Public Function Contains(ByVal value As String, Optional ByVal startIndex As Integer = 1, Optional ByVal endIndex As Integer = -1) As Boolean Implements ITextBuffer.Contains
        Try

            ' A negative endIndex means search up to the last item. On an empty list the loop does
            ' not run and the result is False.
            If endIndex < 0 Then
                endIndex = Me.m_Identifier.Count()
            End If

            For index As Integer = startIndex To endIndex
                If Me.m_Identifier(index).ToString() = value Then
                    Return True
                End If
            Next

            Return False

        Catch
            Throw
        End Try
    End Function
    ''' <summary>
    ''' gets the state how item may be added if they are duplicated
    ''' </summary>
    Public Function AllowDuplicates() As Boolean
        Return Me.m_AddIdenticalIdentifier
    End Function

    ''' <summary>
    ''' sets the state how item may be added if they are duplicated
    ''' </summary>
    Public Sub SetEnabled(ByVal value As Boolean) Implements ITextBuffer.SetEnabled
        ' True allows duplicate values. False makes Insert skip values that are already present.
        Me.m_AddIdenticalIdentifier = value
    End Sub
    '' <summary>
    '' Gets whether the Value is trimmed before adding to Collection
    '' </summary>
    Public Function Enabled() As Boolean Implements ITextBuffer.Enabled
        ' This reads the trim flag, not the duplicate flag.
        Return Me.m_IdentifierTrimmed
    End Function

    '' <summary>
    '' Sets whether the Value is trimmed before adding to Collection
    '' </summary>
    Public Sub Enabled(ByVal value As Boolean) Implements ITextBuffer.Enabled
        Me.m_IdentifierTrimmed = value
    End Sub
    ''' <summary>
    ''' Add one Value to Indentifier Collection
    ''' </summary>
    Public Sub Insert(ByVal value As String) Implements ITextBuffer.Insert
        Try

            ' " IF we trim the strings before adding... 
            ' " avoid multiple trimming every time we check, trim once on Add.
            If Me.m_IdentifierTrimmed Then
                ' Trimming happens before the duplicate check, so " A" and "A" count as the same
                ' value when trimming is on.
                value = Trim(value)
            End If

            '    '' determine whether the value shall be added in a distinct manner
            If Me.m_AddIdenticalIdentifier Then
                Me.m_Identifier.Add(value)
            Else
                If Not Me.Contains(value) Then
                    ' In distinct mode the value is also stored as the key. The Contains check
                    ' before it prevents a second add with that same key.
                    Me.m_Identifier.Add(value, value)

                End If
            End If

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Add multiple Values to Indentifier Collection
    ''' </summary>
    Public Sub Fill(ByRef values As Collection, Optional ByVal startIndex As Integer = 1, Optional ByVal endIndex As Integer = -1) Implements ITextBuffer.Fill
        ' A negative endIndex copies up to the last source item. Each item goes through Insert, so
        ' the trim and duplicate rules apply.
        If endIndex < 0 Then
            endIndex = values.Count()
        End If

        For index As Integer = startIndex To endIndex
            Me.Insert(values(index).ToString())
        Next
    End Sub
    ''' <summary>
    ''' Clear Collection of Indetifier
    ''' </summary>
    Public Sub Clear()
        Me.m_Identifier.Clear()
    End Sub
    ''' <summary>
    ''' Remove one Indentifier from Collection with Key
    ''' </summary>
    Public Sub Remove(ByVal index As Integer)
        Try

            ' This removes by 1-based position, and later items shift down by one.
            Me.m_Identifier.Remove(index)

        Catch
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Gets all added Indentifier to a String
    ''' </summary>
    Public Function Replace(Optional ByVal separator As String = ", ", Optional ByVal lastSeparator As String = " and ") As String Implements ITextBuffer.Replace
        Try
            Dim builder As StringBuilder = New StringBuilder()

            ' The items are A, B and C. The loop adds "A, ", the next step adds "B and ", and the
            ' last adds "C", giving "A, B and C". One item gives "A" and none gives "".
            For index As Integer = 1 To Me.m_Identifier.Count - 2
                builder.Append(Me.m_Identifier(index).ToString())
                builder.Append(separator)
            Next

            If Me.m_Identifier.Count > 1 Then
                builder.Append(Me.m_Identifier(Me.m_Identifier.Count - 1).ToString() + lastSeparator)
            End If

            If Me.m_Identifier.Count > 0 Then
                builder.Append(Me.m_Identifier(Me.m_Identifier.Count).ToString())
            End If

            Return builder.ToString()
        Catch
            Throw
        End Try
    End Function

    Public Function Identifiers2Collection() As Collection

        Try
            Dim result As Collection = New Collection()

            For index As Integer = 1 To Me.m_Identifier.Count()
                ' The result is a new Collection in the same order without keys, so removing from
                ' it leaves this list unchanged.
                result.Add(Me.m_Identifier(index), Nothing, Nothing, Nothing)
            Next

            Return result

        Catch
            Throw
        End Try
    End Function

#End Region

End Class
