Option Explicit On



''' <summary>
''' マスタ取込用 USBフォルダ選択ポップアップ
''' </summary>
''' <remarks></remarks>
Public Class MasterImportSubForm
    Inherits Z01I01V01.Forms.BaseSubForm
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.m_Controls.Add(Me.cmbUSB)
        Me.m_Controls.Add(Me.btnOK)
        Me.m_Controls.Add(Me.btnCancel)
    End Sub

    ''' <summary>
    ''' フォームロード
    ''' </summary>
    ''' <param name="sender"></param> 
    ''' <param name="e"></param> 
    ''' <remarks></remarks>
    Private Sub MasterImportSubForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'ドライブの選択候補をクリア
        Me.cmbUSB.Items.Clear()

        '論理ドライブ名取得
        Dim driveNames As String()
        ' Every logical drive is returned as a root path such as "C:\", fixed drives included, so
        ' the list is not limited to USB drives.
        driveNames = System.Environment.GetLogicalDrives()

        '取得したドライブ名をコンボボックスに追加
        Dim driveName As String
        For Each driveName In driveNames
            ' Items were cleared above, so reloading the form never lists a drive twice; nothing
            ' is preselected, so the box's Text stays empty until a drive is chosen.
            Me.cmbUSB.Items.Add(driveName)
        Next
    End Sub

    ''' <summary>
    ''' 「戻る」ボタンクリックイベント処理
    ''' </summary>
    ''' <param name="sender"></param> 
    ''' <param name="e"></param> 
    ''' <remarks></remarks>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '処理なし
    End Sub

    ''' <summary>
    ''' 「取込」ボタンクリックイベント処理
    ''' </summary>
    ''' <param name="sender"></param> 
    ''' <param name="e"></param> 
    ''' <remarks></remarks>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        'システムコンテキストにUSB情報を格納
        Z01I01V01.Configuration.SystemContext.USBDrive = Me.cmbUSB.Text
    End Sub
End Class
