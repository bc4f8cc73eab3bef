''' <summary>
''' Provides extension methods that convert COM-facing enums and bytes to and from nullable values,
''' treating a designated "not set" value as Nothing. They also flip pair directions and scoring
''' sides between NorthSouth and EastWest. Each method is a pure mapping with no shared state.
''' </summary>
Public Module EnumExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToNullable(triState As Enums.TriBooleanState) As Boolean?
        Select Case triState
            Case Enums.TriBooleanState.Unspecified
                Return Nothing
            Case Enums.TriBooleanState.IsTrue
                Return True
            Case Enums.TriBooleanState.IsFalse
                Return False
            Case Else
                Return Nothing
        End Select
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToTriState(value As Boolean?) As Enums.TriBooleanState
        If Not value.HasValue Then
            Return Enums.TriBooleanState.Unspecified
        End If
        If value.GetValueOrDefault = True Then
            Return Enums.TriBooleanState.IsTrue
        End If
        If value.GetValueOrDefault = False Then
            Return Enums.TriBooleanState.IsFalse
        End If
        Return Enums.TriBooleanState.Unspecified
    End Function

    ''' <summary>
    ''' Only NotSetOrDefault becomes Nothing. Every other value passes through unchanged, including
    ''' values with no name in the enum.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToNullable(direction As Enums.ComDirection) As Enums.ComDirection?
        Select Case direction
            Case Enums.ComDirection.NotSetOrDefault
                Return Nothing
            Case Else
                Return direction
        End Select
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToNullable(moment As Enums.ComMoment) As Enums.ComMoment?
        Select Case moment
            Case Enums.ComMoment.NotSet
                Return Nothing
            Case Else
                Return moment
        End Select
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToNullable(ByVal value As Byte) As Byte?
        If value = 0 Then
            Return Nothing
        Else
            Return value
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Opposite(value As Enums.ComPairDirection) As Enums.ComPairDirection

        If value = Enums.ComPairDirection.NorthSouth Then
            Return Enums.ComPairDirection.EastWest
        End If

        If value = Enums.ComPairDirection.EastWest Then
            Return Enums.ComPairDirection.NorthSouth
        End If

        Return Enums.ComPairDirection.NotSet

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function Opposite(value As Enums.ComScoringSide) As Enums.ComScoringSide

        If value = Enums.ComScoringSide.NorthSouth Then
            Return Enums.ComScoringSide.EastWest
        End If

        If value = Enums.ComScoringSide.EastWest Then
            Return Enums.ComScoringSide.NorthSouth
        End If

        Return Enums.ComScoringSide.NotSetOrDefault

    End Function

End Module
