Imports PrileTix.Compare.Contracts
''' <summary>
''' A class to store the content of a text information from a old /new gaeb code.
''' </summary>
Public Class Text
    Implements PrileTix.Compare.Contracts.IText

#Region "Private fields"

    Private gvContent As String
    Private gvHtmlContent As String
    Private gvRTFContent As String
    Private gvTxtContent As String
    Private gvTextType As PrileTix.Compare.Contracts.IText.enTextType

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes an instance of Text code class.
    ''' </summary>
    ''' <param name="Content">The content of the text code.</param>
    ''' <param name="Type">A value that identifies the type of the text to store.</param>
    Public Sub New(ByVal Content As String, ByVal Type As PrileTix.Compare.Contracts.IText.enTextType)
        ' Content always keeps the input unchanged; only the format field matching Type is filled,
        ' and the other two stay Nothing.
        Try
            gvContent = Content
            gvTextType = Type
            Select Case Type
                Case Contracts.IText.enTextType.Html
                    ' Html is written straight into the field, while Rtf and Txt go through their
                    ' property setters, so Txt input also passes through the ContentTxt setter
                    ' rules.
                    gvHtmlContent = Content
                Case Contracts.IText.enTextType.Rtf
                    ContentRTF = Content
                Case Contracts.IText.enTextType.Txt
                    ContentTxt = Content
            End Select
        Catch
            Throw
        End Try
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Gets or sets the content after string replacement process.
    ''' </summary>
    Public Property Content As String Implements PrileTix.Compare.Contracts.IText.Content
        Get
            ' Content is independent of the format fields; setting it later does not update
            ' ContentHtml, ContentRTF or ContentTxt.
            Return gvContent
        End Get
        Set(value As String)
            gvContent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the content using html format.
    ''' </summary>
    Public Property ContentHtml As String Implements PrileTix.Compare.Contracts.IText.ContentHtml
        Get
            Return gvHtmlContent
        End Get
        Set(value As String)
            gvHtmlContent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the content using rich text format.
    ''' </summary>
    Public Property ContentRTF As String Implements PrileTix.Compare.Contracts.IText.ContentRTF
        Get
            Return gvRTFContent
        End Get
        Set(value As String)
            gvRTFContent = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the content in unformatted plain text.
    ''' </summary>
    Public Property ContentTxt As String Implements PrileTix.Compare.Contracts.IText.ContentTxt
        Get
            Return gvTxtContent
        End Get
        Set(value As String)
            ' A Nothing value leaves the previous plain text as it was instead of clearing it.
            If value Is Nothing Then
                Return
            End If
            If (value.Contains(vbTab)) Then
                value = Replace(value, vbTab, String.Empty)
            End If
            If (value.Contains(vbCr)) Then
                value = Replace(value, vbCr, vbLf)
            End If
            If (value.Contains(vbLf)) Then
                value = Replace(value, vbLf, String.Empty)
            End If
            gvTxtContent = value

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the type of text stored by the class.
    ''' </summary>
    Public Property TextType As IText.enTextType Implements PrileTix.Compare.Contracts.IText.TextType
        Get
            Return gvTextType
        End Get
        Set(value As PrileTix.Compare.Contracts.IText.enTextType)
            gvTextType = value
        End Set
    End Property

#End Region

End Class
