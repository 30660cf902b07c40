<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSendPosition
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private mainMenu1 As System.Windows.Forms.MainMenu

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSendPosition))
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.lblTesto = New System.Windows.Forms.Label
        Me.btnSend = New System.Windows.Forms.Button
        Me.txtNumero = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtLong = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtLat = New System.Windows.Forms.TextBox
        Me.btnGPS = New System.Windows.Forms.Button
        Me.txtDescrizione = New System.Windows.Forms.TextBox
        Me.lbl1 = New System.Windows.Forms.Label
        Me.lblChars = New System.Windows.Forms.Label
        Me.Status = New System.Windows.Forms.StatusBar
        Me.Timer = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.Add(Me.MenuItem1)
        Me.mainMenu1.MenuItems.Add(Me.MenuItem2)
        '
        'MenuItem1
        '
        Me.MenuItem1.Text = "Chiudi"
        '
        'MenuItem2
        '
        Me.MenuItem2.Text = "About"
        '
        'lblTesto
        '
        Me.lblTesto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblTesto.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblTesto.ForeColor = System.Drawing.Color.Firebrick
        Me.lblTesto.Location = New System.Drawing.Point(8, 216)
        Me.lblTesto.Name = "lblTesto"
        Me.lblTesto.Size = New System.Drawing.Size(109, 26)
        Me.lblTesto.Text = "Numero"
        Me.lblTesto.Visible = False
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.Location = New System.Drawing.Point(8, 211)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(218, 31)
        Me.btnSend.TabIndex = 6
        Me.btnSend.Text = "Invia a JalmeRa.it"
        '
        'txtNumero
        '
        Me.txtNumero.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNumero.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtNumero.Location = New System.Drawing.Point(8, 231)
        Me.txtNumero.MaxLength = 8
        Me.txtNumero.Name = "txtNumero"
        Me.txtNumero.Size = New System.Drawing.Size(0, 23)
        Me.txtNumero.TabIndex = 5
        Me.txtNumero.Text = "+390000000000"
        Me.txtNumero.Visible = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.ForeColor = System.Drawing.Color.Firebrick
        Me.Label1.Location = New System.Drawing.Point(8, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 26)
        Me.Label1.Text = "Lon"
        '
        'txtLong
        '
        Me.txtLong.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLong.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtLong.Location = New System.Drawing.Point(46, 24)
        Me.txtLong.MaxLength = 100
        Me.txtLong.Name = "txtLong"
        Me.txtLong.Size = New System.Drawing.Size(180, 23)
        Me.txtLong.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label2.ForeColor = System.Drawing.Color.Firebrick
        Me.Label2.Location = New System.Drawing.Point(8, 7)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 26)
        Me.Label2.Text = "Lat"
        '
        'txtLat
        '
        Me.txtLat.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLat.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.txtLat.Location = New System.Drawing.Point(46, 2)
        Me.txtLat.MaxLength = 100
        Me.txtLat.Name = "txtLat"
        Me.txtLat.Size = New System.Drawing.Size(180, 23)
        Me.txtLat.TabIndex = 1
        '
        'btnGPS
        '
        Me.btnGPS.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGPS.Location = New System.Drawing.Point(8, 47)
        Me.btnGPS.Name = "btnGPS"
        Me.btnGPS.Size = New System.Drawing.Size(218, 31)
        Me.btnGPS.TabIndex = 3
        Me.btnGPS.Text = "Leggi dal GPS"
        '
        'txtDescrizione
        '
        Me.txtDescrizione.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescrizione.Location = New System.Drawing.Point(8, 94)
        Me.txtDescrizione.MaxLength = 1000
        Me.txtDescrizione.Multiline = True
        Me.txtDescrizione.Name = "txtDescrizione"
        Me.txtDescrizione.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtDescrizione.Size = New System.Drawing.Size(219, 117)
        Me.txtDescrizione.TabIndex = 4
        '
        'lbl1
        '
        Me.lbl1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lbl1.ForeColor = System.Drawing.Color.Firebrick
        Me.lbl1.Location = New System.Drawing.Point(8, 78)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(123, 19)
        Me.lbl1.Text = "Messaggio"
        '
        'lblChars
        '
        Me.lblChars.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblChars.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.lblChars.ForeColor = System.Drawing.Color.Firebrick
        Me.lblChars.Location = New System.Drawing.Point(158, 78)
        Me.lblChars.Name = "lblChars"
        Me.lblChars.Size = New System.Drawing.Size(68, 19)
        Me.lblChars.Text = "(0 SMS)"
        Me.lblChars.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Status
        '
        Me.Status.Location = New System.Drawing.Point(0, 242)
        Me.Status.Name = "Status"
        Me.Status.Size = New System.Drawing.Size(240, 26)
        '
        'Timer
        '
        Me.Timer.Interval = 1000
        '
        'frmSendPosition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 268)
        Me.Controls.Add(Me.txtDescrizione)
        Me.Controls.Add(Me.Status)
        Me.Controls.Add(Me.lblChars)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.btnGPS)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtLat)
        Me.Controls.Add(Me.txtLong)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.txtNumero)
        Me.Controls.Add(Me.lblTesto)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mainMenu1
        Me.Name = "frmSendPosition"
        Me.Text = "Invia Posizione a JalmeRa.It"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTesto As System.Windows.Forms.Label
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents txtNumero As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLong As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtLat As System.Windows.Forms.TextBox
    Friend WithEvents btnGPS As System.Windows.Forms.Button
    Friend WithEvents txtDescrizione As System.Windows.Forms.TextBox
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents lblChars As System.Windows.Forms.Label
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents Status As System.Windows.Forms.StatusBar
    Friend WithEvents Timer As System.Windows.Forms.Timer

End Class
