Imports B310CTRL
''' <summary>
''' Dialog for adding or editing an IO module; the caller sets Mode, Port, UnitNum, PortNames and
''' UnitNames before showing it, then reads Port and ModuleName back after an OK result.
''' </summary>
Public Class frmAddModule
    ''' <summary>
    ''' FillPortComboBox reads indexes 0 to 7 directly, so any array assigned through PortNames
    ''' needs at least eight entries.
    ''' </summary>
    Private mPortNames(7) As String 'array of ports that are in use by other IO modules
    Private mUnitNames(7) As String 'array of unit names already used
    Private mSelPort As String 'selected comm port
    Private mUnitNum As Integer 'unit number of module
    Private mMode As String 'add/edit mode

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim i As Integer

        For i = 0 To 7
            ' The entry at the module's own UnitNum is skipped, so an edited module may keep its
            ' current name and only clashes with other modules are rejected.
            If txtModName.Text = mUnitNames(i) And i <> UnitNum Then
                MsgBox("Please enter a unique Module Name.", MsgBoxStyle.OkOnly, "QUAVOVEX Analog Input/Output Module")
                Exit Sub
            End If
        Next

        ' The port is copied only on OK, so a cancelled dialog leaves Port at whatever the caller
        ' set.
        mSelPort = cmbPort.SelectedItem
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' FillPortComboBox, the Shown handler and the Load handler treat only the exact text "Edit" as
    ''' edit mode; any other value behaves as add mode.
    ''' </summary>
    Property Mode() As String
        Get
            Return mMode
        End Get
        Set(ByVal value As String)
            mMode = value
        End Set
    End Property

    Property Port() As String
        Get
            Return mSelPort
        End Get
        Set(ByVal Value As String)
            mSelPort = Value
        End Set
    End Property

    Property UnitNum() As Integer
        Get
            Return mUnitNum
        End Get
        Set(ByVal Value As Integer)
            mUnitNum = Value
        End Set
    End Property

    Property ModuleName() As String
        Get
            Return txtModName.Text
        End Get
        Set(ByVal Value As String)
            txtModName.Text = Value
        End Set
    End Property

    Property PortNames() As String()
        Get
            Return mPortNames
        End Get
        Set(ByVal PName() As String)
            mPortNames = PName
        End Set
    End Property

    Property UnitNames() As String()
        Get
            Return mUnitNames
        End Get
        Set(ByVal UName() As String)
            mUnitNames = UName
        End Set
    End Property

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub FillPortComboBox()
        ' Fill COM port combo without already used ports
        Dim r_Controller As clsB310ControlBus
        Dim i, j As Integer
        Dim Active As Boolean
        cmbPort.Items.Clear()
        ' In edit mode the current port is listed first without being probed, so it stays
        ' selectable.
        If mMode = "Edit" Then
            cmbPort.Items.Add(mSelPort)
        End If

        For Each s_PortName As String In My.Computer.Ports.SerialPortNames

            If s_PortName <> mPortNames(0) And s_PortName <> mPortNames(1) And _
            s_PortName <> mPortNames(2) And s_PortName <> mPortNames(3) And _
            s_PortName <> mPortNames(4) And s_PortName <> mPortNames(5) And _
            s_PortName <> mPortNames(6) And s_PortName <> mPortNames(7) Then
                ' The first three characters are dropped and the rest is converted to a number;
                ' for example "COM12" gives 12 for the bus constructor.
                i = CType(s_PortName.Remove(0, 3), Integer)
                r_Controller = New clsB310ControlBus(i, 38400)
                r_Controller.StartComm()
                j = 0
                Active = False
                ' Polls at most five times, 200 ms apart, stopping early once the first controller
                ' reports active, so an unanswered port costs about one second.
                While (Not Active And j < 5)
                    Threading.Thread.Sleep(200)
                    If r_Controller.Controllers(0).Active Then
                        ' Add unused port to combobox
                        Active = True
                    End If
                    j += 1
                End While
                ' The bus is disposed before the next port is tried, whatever the probe found.
                r_Controller.Dispose()
                r_Controller = Nothing
                If Active Then
                    cmbPort.Items.Add(s_PortName)
                End If
            End If
        Next
    End Sub

    Private Sub frmAddModule_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        lblScan.Visible = True
        cmbPort.Enabled = False
        ' Refresh paints the scan label and disabled combo before the blocking scan runs on the UI
        ' thread.
        Me.Refresh()
        FillPortComboBox()
        ' Reselection is needed because the fill cleared the list and its selection.
        If mMode = "Edit" Then cmbPort.SelectedItem = mSelPort
        lblScan.Visible = False
        cmbPort.Enabled = True
    End Sub

    Private Sub frmAddModule_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Mode must be set before the form loads for the title to change.
        If mMode = "Edit" Then Me.Text = "Edit IO Module Settings"
    End Sub
End Class
