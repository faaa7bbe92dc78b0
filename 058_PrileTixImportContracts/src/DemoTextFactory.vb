''' <summary>
''' Turns a requested kind of demo text into an IDemoText instance. GetText dispatches on the enum
''' and hands the loose ParamArray to a private helper for each randomized kind, which checks it
''' before building the concrete text around the supplied randomizer.
''' </summary>
Public Class DemoTextFactory

    Public Enum DemoTextType
        Front
        Random
        RandomMoving
    End Enum

    ''' <summary>
    ''' Random and RandomMoving need exactly one IRandomizer in params, or
    ''' ArgumentOutOfRangeException is thrown. Front ignores params, and an unknown type returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetText(type As DemoTextType, ByVal ParamArray params() As Object) As IDemoText
        Select Case type
            Case DemoTextType.Front
                Return New DemoTextFront
            Case DemoTextType.Random
                Return getTextRandom(params)
            Case DemoTextType.RandomMoving
                Return getTextRandomMoving(params)
            Case Else
                Return Nothing
        End Select
    End Function

    Private Shared Function getTextRandom(ByVal params() As Object) As DemoTextRandom
        ' OrElse short-circuits, so an empty array fails on the count before params(0) is indexed,
        ' and a Nothing element fails the TypeOf test.
        If (params.Count() <> 1) OrElse (Not TypeOf params(0) Is IRandomizer) Then
            Throw New ArgumentOutOfRangeException("randomizer")
        End If
        ' The TypeOf test above guarantees this DirectCast cannot fail.
        Return New DemoTextRandom(DirectCast(params(0), IRandomizer))
    End Function

    Private Shared Function getTextRandomMoving(ByVal params() As Object) As DemoTextRandomMoving
        ' This is the same check as in getTextRandom, so keep both in step if the argument rules
        ' change.
        If (params.Count() <> 1) OrElse (Not TypeOf params(0) Is IRandomizer) Then
            Throw New ArgumentOutOfRangeException("randomizer")
        End If

        Return New DemoTextRandomMoving(DirectCast(params(0), IRandomizer))
    End Function

End Class
