Public Class frmConfig

    ''' <summary>
    ''' Gets or sets the name of the prnter port.
    ''' </summary>
    Public Property PortName As String
        '
        ' Get the port name
        '
        Get
            Return Me.txtPort.Text
        End Get
        '
        ' Set the port name
        '
        Set(value As String)
            Me.txtPort.Text = value
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the printing start x/y position
    ''' </summary>
    Public Property PrintPos As String
        '
        ' Get the printpos
        '
        Get
            Return Me.txtPrintPos.Text
        End Get
        '
        ' Set the printpos
        '
        Set(value As String)
            Me.txtPrintPos.Text = value
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the platen type of the printer.
    ''' </summary>
    Public Property PlatenType As Integer

        Get
            Return Me.cboPlaten.SelectedIndex
        End Get

        Set(value As Integer)
            ' Outside -1 to Items.Count - 1 this throws; -1 clears the selection, which is also
            ' what the getter returns when nothing is chosen.
            Me.cboPlaten.SelectedIndex = value
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the dispaly of advanced options
    ''' </summary>
    Public Property AdvancedMode As Boolean
        '
        ' Get the advanced mode
        '
        Get
            Return Me.chkAdvanced.Checked
        End Get
        '
        ' Set the advanced mode
        '
        Set(value As Boolean)
            Me.chkAdvanced.Checked = value
        End Set

    End Property

    ''' <summary>
    ''' Gets or sets the display of debug/status information
    ''' </summary>
    Public Property DebugView As Boolean
        '
        ' Get the debug viewing
        '
        Get
            Return Me.chkDebug.Checked
        End Get
        '
        ' Set the debug viewing
        '
        Set(value As Boolean)
            Me.chkDebug.Checked = value
        End Set

    End Property

    Public Property LongY As Boolean
        '
        ' Get the long Y setting
        '
        Get
            Return Me.chkLongY.Checked
        End Get
        '
        ' Set the long Y setting
        '
        Set(value As Boolean)
            Me.chkLongY.Checked = value
        End Set

    End Property
    Dim model As Integer

    ''' <summary>
    ''' Gets or sets the printer model.
    ''' </summary>
    Public Property PrinterModel As Integer
        '
        ' Get the model
        '
        Get
            Return model

        End Get
        '
        ' Set the model
        '
        Set(value As Integer)

            model = value

            ' Values other than 1 to 3 are still stored in model, but leave whichever option was
            ' last checked as it is.
            Select Case value

                Case 1 : Me.optMOD1.Checked = True

                Case 2 : Me.optMOD2.Checked = True

                Case 3 : Me.optMiniGun.Checked = True

            End Select

        End Set

    End Property

    Private Sub frmConfig_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub


    ''' <summary>
    ''' Both buttons carry a DialogResult, so the caller tells OK from Cancel by the ShowDialog
    ''' result; closing keeps it.
    ''' </summary>
    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click

        Close()
    End Sub

    Private Sub optMOD1_CheckedChanged(sender As Object, e As EventArgs) Handles optMOD1.CheckedChanged

        If optMOD1.Checked = True Then

            model = 1

            ' Unchecking the other option fires its handler, which does nothing because its
            ' Checked test fails.
            optMOD2.Checked = False
            lblPlaten.Visible = False

        End If

    End Sub

    Private Sub optMOD2_CheckedChanged(sender As Object, e As EventArgs) Handles optMOD2.CheckedChanged

        If optMOD2.Checked = True Then

            model = 2

            optMOD1.Checked = False
            lblPlaten.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Str writes a leading space before a non-negative number and always uses a period as the
    ''' decimal separator, so PrintPos then returns that text as is.
    ''' </summary>
    Private Sub cmdDefault_Click(sender As Object, e As EventArgs) Handles cmdDefault.Click

        '
        ' Set the default printposition
        '
        txtPrintPos.Text = Str(24.756944444444443)

    End Sub
End Class
