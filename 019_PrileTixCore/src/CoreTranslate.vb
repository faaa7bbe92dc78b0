' Translates texts for other assemblies by building a path-like key and delegating to the core's
' MsgText, which prefixes the product name. One overload takes a key, the other builds it from a
' control's Name and a part name and falls back to the control's current text. On any error the
' default text is returned and the error logged.
Option Compare Text
Option Explicit On

Imports System
Imports PrileTix.Contracts
Imports log4net
Imports System.Windows.Forms
Imports System.IO

Partial Public Class Core
    ''' <summary>
    '''Dispatcher
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class CoreTranslate
        Implements PrileTix.Contracts.ICore.ITranslate

        ''' <summary>
        ''' Logmanager GetLogger()-Instanz
        ''' </summary>
        ''' <remarks></remarks>
        Private _log As ILog = Nothing
        Private _core As PrileTix.Contracts.ICore = Nothing

        Public Sub New(ByVal core As PrileTix.Contracts.ICore)
            _log = LogManager.GetLogger(GetType(CoreTranslate))
            _core = core
        End Sub

        ''' <summary>
        ''' Eindeutig übersetzten Langtext eines Standardtextes ermitteln mit freien Argumenten
        ''' </summary>
        ''' <param name="assemblyName"></param>
        ''' <param name="key"></param>
        ''' <param name="defaultText"></param>
        ''' <param name="params"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function MsgText(ByVal assemblyName As String, ByVal key As String, ByVal defaultText As String, ByVal ParamArray params() As Object) As String Implements Contracts.ICore.ITranslate.MsgText
            Return MsgTextPriv(assemblyName, key, defaultText, params)
        End Function

        Private Function MsgTextPriv(ByVal assemblyName As String, ByVal key As String, ByVal defaultText As String, ByVal params() As Object) As String
            Try
                ' e.g. assembly A and key K give A\K, which the core's MsgText turns into
                ' Product\A\K.
                defaultText = _core.MsgText(Path.Combine(assemblyName, key), defaultText, params)

            Catch ex As Exception
                _log.Error(ex.Message, ex)
            End Try
            Return defaultText
        End Function

        Public Function MsgText(ByVal assemblyName As String, ByVal ctrl As Control, ByVal defaultText As String, ByVal ctrlPart As String, ByVal ParamArray params() As String) As String Implements Contracts.ICore.ITranslate.MsgText
            Return MsgTextPriv(assemblyName, ctrl, defaultText, ctrlPart, params)
        End Function

        Private Function MsgTextPriv(ByVal assemblyName As String, ByVal ctrl As Control, ByVal defaultText As String, ByVal ctrlPart As String, ByVal params() As String) As String
            Try
                ' A default text that is empty or whitespace only is replaced by the control's
                ' current text.
                If String.IsNullOrWhiteSpace(defaultText) Then
                    defaultText = ctrl.Text
                End If
                ' e.g. assembly A, control btnOk and part Text give the key A\btnOk\Text; the
                ' String params are passed on as Objects.
                defaultText = _core.MsgText(Path.Combine(assemblyName, ctrl.Name, ctrlPart), defaultText, params)
            Catch ex As Exception
                _log.Error(ex.Message, ex)
            End Try
            Return defaultText
        End Function
    End Class
End Class
