''' <summary>
''' Splits a tag on a delimiter and exposes the first five pieces as Par1 to Par5; further pieces
''' are dropped and missing ones stay Nothing. When a parameter count is given, the validity flag is
''' set only if the split yields exactly that many pieces.
''' </summary>
Friend Class Util_TagSplitter
    'Parameters delimited by ":"
    Private wPar1, wPar2, wPar3, wPar4, wPar5 As String
    Private wValid As Boolean = False

    Public Sub New(ByVal wTag As String, ByVal Delimiter As String, Optional ByVal NumberOfParameters As Integer = -1)
        ' An empty delimiter is rejected before splitting.
        If Delimiter = "" Then Throw New ArgumentException("Invalid delimiter")
        Dim s() As String = Split(wTag, Delimiter)
        ' Example: "key:3" with ":" gives N = 2, Par1 "key" and Par2 "3".
        Dim N = s.GetUpperBound(0) + 1 '# parameters
        If N > 0 Then wPar1 = s(0)
        If N > 1 Then wPar2 = s(1)
        If N > 2 Then wPar3 = s(2)
        If N > 3 Then wPar4 = s(3)
        If N > 4 Then wPar5 = s(4)
        If NumberOfParameters <> -1 Then
            If N = NumberOfParameters Then wValid = True
        Else
            wValid = True '(Any # of parameters is accepted)
        End If
    End Sub

    ReadOnly Property Par1() As String
        Get
            Return wPar1
        End Get
    End Property

    ReadOnly Property Par2() As String
        Get
            Return wPar2
        End Get
    End Property

    ReadOnly Property Par3() As String
        Get
            Return wPar3
        End Get
    End Property

    ReadOnly Property Par4() As String
        Get
            Return wPar4
        End Get
    End Property

    ReadOnly Property Par5() As String
        Get
            Return wPar5
        End Get
    End Property


End Class
