Namespace Forms

    ''' <summary>
    ''' 画面の基本クラス。表示時に Initialize、続いて InitializeForm を呼ぶ。
    ''' WaitingForm に渡すと、その待機中に ProcessWithWaitingForm が実行される。
    ''' </summary>
    Public Class BaseSubForm
        Inherits Form

        ''' <summary>画面の入力・操作項目。</summary>
        Protected m_Controls As New List(Of Control)
        ''' <summary>呼出元への戻り値。</summary>
        Public retResult As String = String.Empty

        ''' <summary>
        ''' Empty hook; subclasses override it to prepare state before InitializeForm.
        ''' </summary>
        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeForm()
        End Sub

        ''' <summary>
        ''' The default True makes WaitingForm close with OK when a subclass does no work.
        ''' </summary>
        Public Overridable Function ProcessWithWaitingForm(ByVal argWaitingForm As WaitingForm) As Boolean
            Return True
        End Function

        Public Overridable Function ProcessWithWaitingForm(ByVal argWaitingForm As WaitingForm, ByVal switch As String) As Boolean
            Return True
        End Function

        Public Overridable Sub CancelWaitingForm(ByVal argWaitingForm As WaitingForm)
        End Sub

        ''' <summary>
        ''' Initialize and then InitializeForm run before MyBase.OnLoad raises the Load event, so
        ''' Load handlers see what they set up.
        ''' </summary>
        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            Initialize()
            InitializeForm()
            MyBase.OnLoad(e)
        End Sub
    End Class
End Namespace
