
''' <summary>
''' Exposes a survey's display options as Boolean properties packed into one Short, stored as text
''' in the survey's "ScoreSettings" property, with bit values 1 for the symbol, 2 for the score, 4
''' for the poll result, 8 for correct answers and 16 for selected answers. The Survey is created on
''' first access and loaded only when SurveyId is above 0, so setting SurveyId after that first
''' access does not reload it. Total and Questions pass straight through to that Survey. Every flag
''' getter re-reads and re-parses ScoreSettings through FlagCheck, and every setter goes through
''' SetFlag, which writes the whole value back as a string.
''' </summary>
Public Class Score

#Region " Declarations "

    Private loObject As Obj

    Private mSurvey As Survey
    Private mlngSurveyId As Integer

    Private Const cSymbol As Short = 1
    Private Const cScore As Short = 2
    Private Const cPollResult As Short = 4
    Private Const cCorrectAnswers As Short = 8
    Private Const cSelectedAnswers As Short = 16

#End Region

#Region " Properties "

    Public Property SurveyId() As Integer
        Get
            SurveyId = mlngSurveyId
        End Get
        Set(ByVal Value As Integer)
            mlngSurveyId = Value
        End Set
    End Property

    Public ReadOnly Property Survey() As Survey
        Get
            If mSurvey Is Nothing Then
                mSurvey = New Survey
                If mlngSurveyId > 0 Then
                    mSurvey.Load(mlngSurveyId)
                End If
            End If
            Survey = mSurvey
        End Get
    End Property

    Public Property ShowSymbol() As Boolean
        Get
            ShowSymbol = FlagCheck(cSymbol)
        End Get
        Set(ByVal Value As Boolean)
            SetFlag(cSymbol, Value)
        End Set
    End Property

    Public Property ShowScore() As Boolean
        Get
            ShowScore = FlagCheck(cScore)
        End Get
        Set(ByVal Value As Boolean)
            SetFlag(cScore, Value)
        End Set
    End Property

    Public Property ShowPollResult() As Boolean
        Get
            ShowPollResult = FlagCheck(cPollResult)
        End Get
        Set(ByVal Value As Boolean)
            SetFlag(cPollResult, Value)
        End Set
    End Property

    Public Property ShowCorrectAnswers() As Boolean
        Get
            ShowCorrectAnswers = FlagCheck(cCorrectAnswers)
        End Get
        Set(ByVal Value As Boolean)
            SetFlag(cCorrectAnswers, Value)
        End Set
    End Property

    Public Property ShowSelectedAnswers() As Boolean
        Get
            ShowSelectedAnswers = FlagCheck(cSelectedAnswers)
        End Get
        Set(ByVal Value As Boolean)
            SetFlag(cSelectedAnswers, Value)
        End Set
    End Property

    Public ReadOnly Property Total() As Integer
        Get
            Total = Survey.Total
        End Get
    End Property

    Public ReadOnly Property Questions() As Questions
        Get
            Questions = Survey.Questions
        End Get
    End Property

    Public Property ScoreSettings() As Short
        Get
            ScoreSettings = 0

            ' An empty property, or text that CShort cannot parse (the error is logged), yields 0,
            ' so every flag then reads False.
            If Survey.Properties("ScoreSettings").Value <> "" Then

                Try

                    ScoreSettings = CShort(Survey.Properties("ScoreSettings").Value)

                Catch ex As Exception
                    Utility.WriteApplicationLog(ex.Message)
                End Try
            End If
        End Get
        Set(ByVal Value As Short)
            Survey.Properties("ScoreSettings").Value = CStr(Value)
        End Set
    End Property

#End Region

#Region " Constructor "

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Finds the highest power of two not above the value, then subtracts powers from that one
    ''' downward until the remainder drops below CheckValue or a match is found. Example with 13
    ''' (8+4+1) and CheckValue 4: the highest bit is 8, so 13-8 leaves 5 with no match; next 5-4
    ''' leaves 1, and since 4 equals CheckValue the result is True. With CheckValue 2 the loop stops
    ''' at remainder 1, which is below 2, so it returns False. A value equal to CheckValue is True,
    ''' and a value below it is False.
    ''' </summary>
    Private Function FlagCheck(ByVal CheckValue As Integer) As Boolean

        Dim lintValue As Integer
        Dim lblnTrue As Boolean
        Dim lintBit As Integer

        lintValue = ScoreSettings

        lblnTrue = False
        lintBit = 0

        If lintValue > CheckValue Then

            While (2 ^ (lintBit + 1) <= lintValue)
                lintBit = lintBit + 1
            End While

            While Not ((lintValue < CheckValue) Or (lblnTrue <> False))

                lintValue = CInt(lintValue - (2 ^ lintBit))

                If (CInt(2 ^ lintBit) = CheckValue) Or (lintValue = CheckValue) Then

                    lblnTrue = True

                End If

                lintBit = lintBit - 1

            End While

        ElseIf lintValue = CheckValue Then

            lblnTrue = True

        End If

        FlagCheck = lblnTrue

    End Function

    ''' <summary>
    ''' Adds or subtracts only when the bit's state actually changes, so the sum stays a valid
    ''' bitmask; for example, setting ShowScore on 5 gives 7, and setting it again leaves 7 instead
    ''' of carrying into the next bit.
    ''' </summary>
    Private Sub SetFlag(ByVal CheckValue As Short, ByVal bit As Boolean)

        If Not FlagCheck(CheckValue) = bit Then

            If bit Then
                ScoreSettings = ScoreSettings + CheckValue
            Else
                ScoreSettings = ScoreSettings - CheckValue
            End If

        End If

    End Sub

#End Region

End Class
