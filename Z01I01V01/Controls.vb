Imports System.ComponentModel

Namespace Controls

    ''' <summary>画面項目のグループ。</summary>
    Public Enum GroupKey
        ''' <summary>
        ''' None is the only member, so every Group property holds None unless another value is cast
        ''' in.
        ''' </summary>
        None = 0
    End Enum

    ''' <summary>入力欄。Value は Text。</summary>
    Public Class EditText
        Inherits TextBox
        Implements ISupportInitialize

        ''' <summary>
        ''' These properties are only stored; no member of this class reads them.
        ''' </summary>
        Public Property AllowSpace As Boolean
        Public Property BgColor As Color
        Public Property CanCustomilze As Boolean
        Public Property FocusColor As Color
        Public Property Format As String
        Public Property Group As GroupKey
        Public Property GuideText As String
        Public Property HighLightText As Boolean
        Public Property IsRequired As Boolean
        Public Property LinkLabelControl As Control

        ''' <summary>
        ''' The getter returns Text, so a value set as 123 reads back as the string "123", and
        ''' Nothing reads back as an empty string.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(ByVal v As Object)
                Text = If(v Is Nothing, String.Empty, v.ToString())
            End Set
        End Property

        Public Sub SetFocus()
            Focus()
        End Sub

        ''' <summary>
        ''' The ISupportInitialize members do nothing, so property setup can be bracketed with
        ''' BeginInit and EndInit safely.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>ラベル。Value は Text。</summary>
    Public Class LabelEx
        Inherits Label
        Implements ISupportInitialize

        Public Property Group As GroupKey
        Public Property GuideText As String

        ''' <summary>
        ''' Same mapping as EditText: the setter stores ToString of the value, and the getter
        ''' returns Text.
        ''' </summary>
        Public Property Value As Object
            Get
                Return Text
            End Get
            Set(ByVal v As Object)
                Text = If(v Is Nothing, String.Empty, v.ToString())
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>機能ボタン。</summary>
    Public Class FunctionButton
        Inherits Button
        Implements ISupportInitialize

        Public Property Assembly As String
        Public Property CanCustomilze As Boolean
        Public Property Group As GroupKey
        Public Property GuideText As String
        Public Property Method As String
        Public Property Parameter As String
        ''' <summary>
        ''' Unlike the other controls, this Value is a plain stored property and is not tied to
        ''' Text.
        ''' </summary>
        Public Property Value As Object

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>選択欄。Value は SelectedValue（一覧を持たなければ Text）。</summary>
    Public Class DropDown
        Inherits ComboBox
        Implements ISupportInitialize

        Public Property BgColor As Color
        Public Property CanCustomilze As Boolean
        Public Property FocusColor As Color
        Public Property Group As GroupKey
        Public Property GuideText As String
        Public Property IsRequired As Boolean
        Public Property KBN_NAME As String

        Public Property Value As Object
            Get
                ' Without a DataSource the getter returns Text; with one it returns SelectedValue.
                Return If(DataSource Is Nothing, Text, SelectedValue)
            End Get
            Set(ByVal v As Object)
                ' Without a DataSource the value is ignored, so setting Value does not change
                ' Text, even though reading Value returns Text.
                If DataSource IsNot Nothing Then SelectedValue = v
            End Set
        End Property

        Public Sub SetFocus()
            Focus()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>チェックボックス。Value は Checked。</summary>
    Public Class CheckBoxEx
        Inherits CheckBox
        Implements ISupportInitialize

        Public Property CanCustomilze As Boolean
        Public Property Group As GroupKey
        Public Property GuideText As String

        ''' <summary>
        ''' Reads and writes Checked directly, so it is always a Boolean and never Nothing.
        ''' </summary>
        Public Property Value As Boolean
            Get
                Return Checked
            End Get
            Set(ByVal v As Boolean)
                Checked = v
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace
