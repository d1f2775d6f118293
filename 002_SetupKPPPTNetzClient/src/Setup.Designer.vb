<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Setup
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Setup))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Willkommen = New System.Windows.Forms.Label()
        Me.Starttext = New System.Windows.Forms.Label()
        Me.OfficePfad = New System.Windows.Forms.TextBox()
        Me.MSSQLOLEDB = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MSSQLODBC = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Deinstallieren_Label = New System.Windows.Forms.Label()
        Me.Deinstallieren = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Frontend_Installation = New System.Windows.Forms.Button()
        Me.Abbrechen = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(636, 25)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(266, 103)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'Willkommen
        '
        Me.Willkommen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Willkommen.Location = New System.Drawing.Point(14, 65)
        Me.Willkommen.Name = "Willkommen"
        Me.Willkommen.Size = New System.Drawing.Size(616, 23)
        Me.Willkommen.TabIndex = 2
        Me.Willkommen.Text = "Willkommen bei der Installation des KPP Auswahltools Version 5.02 (Lokale Install" &
    "ation)"
        '
        'Starttext
        '
        Me.Starttext.AutoSize = True
        Me.Starttext.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Starttext.Location = New System.Drawing.Point(14, 134)
        Me.Starttext.Name = "Starttext"
        Me.Starttext.Size = New System.Drawing.Size(324, 17)
        Me.Starttext.TabIndex = 3
        Me.Starttext.Text = "Folgende Komponenten können installiert werden:"
        '
        'OfficePfad
        '
        Me.OfficePfad.AcceptsReturn = True
        Me.OfficePfad.AcceptsTab = True
        Me.OfficePfad.BackColor = System.Drawing.SystemColors.HighlightText
        Me.OfficePfad.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OfficePfad.ForeColor = System.Drawing.Color.Black
        Me.OfficePfad.Location = New System.Drawing.Point(17, 164)
        Me.OfficePfad.MaximumSize = New System.Drawing.Size(1800, 300)
        Me.OfficePfad.MinimumSize = New System.Drawing.Size(776, 60)
        Me.OfficePfad.Multiline = True
        Me.OfficePfad.Name = "OfficePfad"
        Me.OfficePfad.ReadOnly = True
        Me.OfficePfad.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.OfficePfad.Size = New System.Drawing.Size(885, 150)
        Me.OfficePfad.TabIndex = 10
        Me.OfficePfad.TabStop = False
        '
        'MSSQLOLEDB
        '
        Me.MSSQLOLEDB.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MSSQLOLEDB.Location = New System.Drawing.Point(21, 349)
        Me.MSSQLOLEDB.Name = "MSSQLOLEDB"
        Me.MSSQLOLEDB.Size = New System.Drawing.Size(321, 30)
        Me.MSSQLOLEDB.TabIndex = 43
        Me.MSSQLOLEDB.Text = "&Installation neuer SQL-OLEDB-Treiber"
        Me.MSSQLOLEDB.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(363, 356)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(543, 21)
        Me.Label1.TabIndex = 45
        Me.Label1.Text = "1. Bitte installieren Sie, falls notwendig,  die aktuellen OLEDB-Treiber von Micr" &
    "osoft"
        '
        'MSSQLODBC
        '
        Me.MSSQLODBC.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MSSQLODBC.Location = New System.Drawing.Point(21, 389)
        Me.MSSQLODBC.Name = "MSSQLODBC"
        Me.MSSQLODBC.Size = New System.Drawing.Size(321, 30)
        Me.MSSQLODBC.TabIndex = 44
        Me.MSSQLODBC.Text = "Installation neuer SQL-&ODBC-Treiber"
        Me.MSSQLODBC.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(363, 396)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(543, 21)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "2. Bitte installieren Sie, falls notwendig,  die aktuellen ODBC-Treiber von Micr" &
    "osoft"
        '
        'Deinstallieren_Label
        '
        Me.Deinstallieren_Label.AutoSize = True
        Me.Deinstallieren_Label.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Deinstallieren_Label.Location = New System.Drawing.Point(375, 510)
        Me.Deinstallieren_Label.Name = "Deinstallieren_Label"
        Me.Deinstallieren_Label.Size = New System.Drawing.Size(285, 15)
        Me.Deinstallieren_Label.TabIndex = 42
        Me.Deinstallieren_Label.Text = "Entfernen Sie die Anwendung von diesem Rechner"
        '
        'Deinstallieren
        '
        Me.Deinstallieren.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Deinstallieren.Location = New System.Drawing.Point(21, 503)
        Me.Deinstallieren.Name = "Deinstallieren"
        Me.Deinstallieren.Size = New System.Drawing.Size(321, 30)
        Me.Deinstallieren.TabIndex = 39
        Me.Deinstallieren.Text = "&Deinstallieren"
        Me.Deinstallieren.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(363, 436)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(390, 15)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "4. Installieren Sie anschließend die Anwendung (zwingend notwendig)"
        '
        'Frontend_Installation
        '
        Me.Frontend_Installation.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frontend_Installation.Location = New System.Drawing.Point(21, 429)
        Me.Frontend_Installation.Name = "Frontend_Installation"
        Me.Frontend_Installation.Size = New System.Drawing.Size(321, 30)
        Me.Frontend_Installation.TabIndex = 38
        Me.Frontend_Installation.Text = "&KPP Auswahltool Version 5.02"
        Me.Frontend_Installation.UseVisualStyleBackColor = True
        '
        'Abbrechen
        '
        Me.Abbrechen.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abbrechen.Location = New System.Drawing.Point(786, 503)
        Me.Abbrechen.Name = "Abbrechen"
        Me.Abbrechen.Size = New System.Drawing.Size(120, 30)
        Me.Abbrechen.TabIndex = 40
        Me.Abbrechen.Text = "&Abbruch"
        Me.Abbrechen.UseVisualStyleBackColor = True
        '
        'Setup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(927, 560)
        Me.ControlBox = False
        Me.Controls.Add(Me.MSSQLOLEDB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MSSQLODBC)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Deinstallieren_Label)
        Me.Controls.Add(Me.Deinstallieren)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Frontend_Installation)
        Me.Controls.Add(Me.Abbrechen)
        Me.Controls.Add(Me.OfficePfad)
        Me.Controls.Add(Me.Starttext)
        Me.Controls.Add(Me.Willkommen)
        Me.Controls.Add(Me.PictureBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Setup"
        Me.Text = "Setup KPP AT 5.02 (Lokale Installation)"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Willkommen As System.Windows.Forms.Label
    Friend WithEvents Starttext As System.Windows.Forms.Label
    Friend WithEvents OfficePfad As System.Windows.Forms.TextBox
    Friend WithEvents MSSQLOLEDB As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MSSQLODBC As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Deinstallieren_Label As System.Windows.Forms.Label
    Friend WithEvents Deinstallieren As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Frontend_Installation As System.Windows.Forms.Button
    Friend WithEvents Abbrechen As System.Windows.Forms.Button

End Class
