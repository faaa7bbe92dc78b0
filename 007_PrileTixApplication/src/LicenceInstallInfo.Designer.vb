<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenceInstallInfo
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("x")
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("y")
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lv_UserSug = New System.Windows.Forms.ListView()
        Me.colData = New System.Windows.Forms.ColumnHeader()
        Me.tbHousenummerZusatz = New System.Windows.Forms.TextBox()
        Me.lblnr = New System.Windows.Forms.Label()
        Me.cbFunc = New System.Windows.Forms.ComboBox()
        Me.TitleCombo = New System.Windows.Forms.ComboBox()
        Me.SalutationCombo = New System.Windows.Forms.ComboBox()
        Me.CountryCombo = New System.Windows.Forms.ComboBox()
        Me.EmailBox = New System.Windows.Forms.TextBox()
        Me.FaxNumberBox = New System.Windows.Forms.TextBox()
        Me.FaxAreaBox = New System.Windows.Forms.TextBox()
        Me.tbAnrede = New System.Windows.Forms.TextBox()
        Me.PhoneAreaBox = New System.Windows.Forms.TextBox()
        Me.FamilyNameBox = New System.Windows.Forms.TextBox()
        Me.FirstNameBox = New System.Windows.Forms.TextBox()
        Me.CityBox = New System.Windows.Forms.TextBox()
        Me.PostcodeBox = New System.Windows.Forms.TextBox()
        Me.HouseNumberBox = New System.Windows.Forms.TextBox()
        Me.StreetBox = New System.Windows.Forms.TextBox()
        Me.CompanyBox = New System.Windows.Forms.TextBox()
        Me.EmailLabel = New System.Windows.Forms.Label()
        Me.FaxNumberLabel = New System.Windows.Forms.Label()
        Me.FaxAreaLabel = New System.Windows.Forms.Label()
        Me.lblTelefon = New System.Windows.Forms.Label()
        Me.PhoneAreaLabel = New System.Windows.Forms.Label()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.CityLabel = New System.Windows.Forms.Label()
        Me.PostcodeLabel = New System.Windows.Forms.Label()
        Me.HouseNumberLabel = New System.Windows.Forms.Label()
        Me.StreetLabel = New System.Windows.Forms.Label()
        Me.CompanyLabel = New System.Windows.Forms.Label()
        Me.lblPLZ = New System.Windows.Forms.Label()
        Me.SalutationLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.AutoSize = True
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(722, 420)
        Me.Panel1.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(608, 372)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(105, 37)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Weiter"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.lv_UserSug)
        Me.GroupBox2.Controls.Add(Me.tbHousenummerZusatz)
        Me.GroupBox2.Controls.Add(Me.lblnr)
        Me.GroupBox2.Controls.Add(Me.cbFunc)
        Me.GroupBox2.Controls.Add(Me.TitleCombo)
        Me.GroupBox2.Controls.Add(Me.SalutationCombo)
        Me.GroupBox2.Controls.Add(Me.CountryCombo)
        Me.GroupBox2.Controls.Add(Me.EmailBox)
        Me.GroupBox2.Controls.Add(Me.FaxNumberBox)
        Me.GroupBox2.Controls.Add(Me.FaxAreaBox)
        Me.GroupBox2.Controls.Add(Me.tbAnrede)
        Me.GroupBox2.Controls.Add(Me.PhoneAreaBox)
        Me.GroupBox2.Controls.Add(Me.FamilyNameBox)
        Me.GroupBox2.Controls.Add(Me.FirstNameBox)
        Me.GroupBox2.Controls.Add(Me.CityBox)
        Me.GroupBox2.Controls.Add(Me.PostcodeBox)
        Me.GroupBox2.Controls.Add(Me.HouseNumberBox)
        Me.GroupBox2.Controls.Add(Me.StreetBox)
        Me.GroupBox2.Controls.Add(Me.CompanyBox)
        Me.GroupBox2.Controls.Add(Me.EmailLabel)
        Me.GroupBox2.Controls.Add(Me.FaxNumberLabel)
        Me.GroupBox2.Controls.Add(Me.FaxAreaLabel)
        Me.GroupBox2.Controls.Add(Me.lblTelefon)
        Me.GroupBox2.Controls.Add(Me.PhoneAreaLabel)
        Me.GroupBox2.Controls.Add(Me.HintLabel)
        Me.GroupBox2.Controls.Add(Me.NameLabel)
        Me.GroupBox2.Controls.Add(Me.CityLabel)
        Me.GroupBox2.Controls.Add(Me.PostcodeLabel)
        Me.GroupBox2.Controls.Add(Me.HouseNumberLabel)
        Me.GroupBox2.Controls.Add(Me.StreetLabel)
        Me.GroupBox2.Controls.Add(Me.CompanyLabel)
        Me.GroupBox2.Controls.Add(Me.lblPLZ)
        Me.GroupBox2.Controls.Add(Me.SalutationLabel)
        Me.GroupBox2.Controls.Add(Me.TitleLabel)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(710, 363)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        '
        'lv_UserSug
        '
        Me.lv_UserSug.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.lv_UserSug.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lv_UserSug.BackColor = System.Drawing.SystemColors.Window
        Me.lv_UserSug.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colData})
        Me.lv_UserSug.FullRowSelect = True
        Me.lv_UserSug.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lv_UserSug.HideSelection = False
        Me.lv_UserSug.HotTracking = True
        Me.lv_UserSug.HoverSelection = True
        Me.lv_UserSug.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2})
        Me.lv_UserSug.Location = New System.Drawing.Point(364, 161)
        Me.lv_UserSug.MultiSelect = False
        Me.lv_UserSug.Name = "lv_UserSug"
        Me.lv_UserSug.Size = New System.Drawing.Size(339, 53)
        Me.lv_UserSug.TabIndex = 9
        Me.lv_UserSug.UseCompatibleStateImageBehavior = False
        Me.lv_UserSug.View = System.Windows.Forms.View.Details
        Me.lv_UserSug.Width = 500
        '
        'colData
        '
        '
        'tbHousenummerZusatz
        '
        Me.tbHousenummerZusatz.Location = New System.Drawing.Point(155, 250)
        Me.tbHousenummerZusatz.Name = "tbHousenummerZusatz"
        Me.tbHousenummerZusatz.Size = New System.Drawing.Size(31, 21)
        Me.tbHousenummerZusatz.TabIndex = 21
        Me.tbHousenummerZusatz.Tag = "txt_notrequired"
        Me.tbHousenummerZusatz.Visible = False
        '
        'lblnr
        '
        Me.lblnr.AutoSize = True
        Me.lblnr.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lblnr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblnr.Location = New System.Drawing.Point(3, 345)
        Me.lblnr.Name = "lblnr"
        Me.lblnr.Size = New System.Drawing.Size(86, 15)
        Me.lblnr.TabIndex = 33
        Me.lblnr.Text = "Hausnummer:"
        '
        'cbFunc
        '
        Me.cbFunc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbFunc.FormattingEnabled = True
        Me.cbFunc.ItemHeight = 15
        Me.cbFunc.Location = New System.Drawing.Point(512, 292)
        Me.cbFunc.Name = "cbFunc"
        Me.cbFunc.Size = New System.Drawing.Size(191, 23)
        Me.cbFunc.TabIndex = 32
        '
        'TitleCombo
        '
        Me.TitleCombo.FormattingEnabled = True
        Me.TitleCombo.Location = New System.Drawing.Point(268, 193)
        Me.TitleCombo.Name = "cbTitel"
        Me.TitleCombo.Size = New System.Drawing.Size(90, 23)
        Me.TitleCombo.TabIndex = 14
        '
        'SalutationCombo
        '
        Me.SalutationCombo.FormattingEnabled = True
        Me.SalutationCombo.Location = New System.Drawing.Point(192, 193)
        Me.SalutationCombo.Name = "cbAnrede"
        Me.SalutationCombo.Size = New System.Drawing.Size(69, 23)
        Me.SalutationCombo.TabIndex = 12
        Me.SalutationCombo.Tag = "txt_notrequired"
        '
        'CountryCombo
        '
        Me.CountryCombo.FormattingEnabled = True
        Me.CountryCombo.ItemHeight = 15
        Me.CountryCombo.Location = New System.Drawing.Point(193, 134)
        Me.CountryCombo.Name = "cbCountrySel"
        Me.CountryCombo.Size = New System.Drawing.Size(65, 23)
        Me.CountryCombo.TabIndex = 6
        Me.CountryCombo.Tag = "txt_notrequired"
        '
        'EmailBox
        '
        Me.EmailBox.Location = New System.Drawing.Point(192, 292)
        Me.EmailBox.Name = "tbEMAIL"
        Me.EmailBox.Size = New System.Drawing.Size(314, 21)
        Me.EmailBox.TabIndex = 31
        Me.EmailBox.Tag = "txt_notrequired"
        '
        'FaxNumberBox
        '
        Me.FaxNumberBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FaxNumberBox.Location = New System.Drawing.Point(512, 250)
        Me.FaxNumberBox.Name = "tbFunc"
        Me.FaxNumberBox.Size = New System.Drawing.Size(191, 21)
        Me.FaxNumberBox.TabIndex = 29
        Me.FaxNumberBox.Tag = "txt_notrequired"
        '
        'FaxAreaBox
        '
        Me.FaxAreaBox.Location = New System.Drawing.Point(428, 250)
        Me.FaxAreaBox.Name = "tbTitel"
        Me.FaxAreaBox.Size = New System.Drawing.Size(78, 21)
        Me.FaxAreaBox.TabIndex = 27
        Me.FaxAreaBox.Tag = "txt_notrequired"
        '
        'tbAnrede
        '
        Me.tbAnrede.Location = New System.Drawing.Point(268, 250)
        Me.tbAnrede.Name = "tbAnrede"
        Me.tbAnrede.Size = New System.Drawing.Size(154, 21)
        Me.tbAnrede.TabIndex = 25
        Me.tbAnrede.Tag = "txt_notrequired"
        '
        'PhoneAreaBox
        '
        Me.PhoneAreaBox.Location = New System.Drawing.Point(193, 250)
        Me.PhoneAreaBox.Name = "tbTEL2"
        Me.PhoneAreaBox.Size = New System.Drawing.Size(68, 21)
        Me.PhoneAreaBox.TabIndex = 23
        Me.PhoneAreaBox.Tag = "txt_notrequired"
        '
        'FamilyNameBox
        '
        Me.FamilyNameBox.Location = New System.Drawing.Point(512, 193)
        Me.FamilyNameBox.Name = "tbTelNr"
        Me.FamilyNameBox.Size = New System.Drawing.Size(183, 21)
        Me.FamilyNameBox.TabIndex = 18
        Me.FamilyNameBox.Tag = "txt_notrequired"
        '
        'FirstNameBox
        '
        Me.FirstNameBox.Location = New System.Drawing.Point(364, 193)
        Me.FirstNameBox.Name = "tbFax"
        Me.FirstNameBox.Size = New System.Drawing.Size(142, 21)
        Me.FirstNameBox.TabIndex = 16
        Me.FirstNameBox.Tag = "txt_notrequired"
        '
        'CityBox
        '
        Me.CityBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CityBox.Location = New System.Drawing.Point(364, 134)
        Me.CityBox.Name = "tbFaxVW"
        Me.CityBox.Size = New System.Drawing.Size(339, 21)
        Me.CityBox.TabIndex = 8
        Me.CityBox.Tag = "txt_notrequired"
        '
        'PostcodeBox
        '
        Me.PostcodeBox.Location = New System.Drawing.Point(267, 134)
        Me.PostcodeBox.Name = "tbVorname"
        Me.PostcodeBox.Size = New System.Drawing.Size(91, 21)
        Me.PostcodeBox.TabIndex = 7
        Me.PostcodeBox.Tag = "txt_notrequired"
        '
        'HouseNumberBox
        '
        Me.HouseNumberBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HouseNumberBox.Location = New System.Drawing.Point(512, 103)
        Me.HouseNumberBox.Name = "tbHausnummer"
        Me.HouseNumberBox.Size = New System.Drawing.Size(191, 21)
        Me.HouseNumberBox.TabIndex = 4
        Me.HouseNumberBox.Tag = "txt_notrequired"
        '
        'StreetBox
        '
        Me.StreetBox.Location = New System.Drawing.Point(193, 103)
        Me.StreetBox.Name = "tbStrasse"
        Me.StreetBox.Size = New System.Drawing.Size(313, 21)
        Me.StreetBox.TabIndex = 3
        Me.StreetBox.Tag = "txt_notrequired"
        '
        'CompanyBox
        '
        Me.CompanyBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CompanyBox.Location = New System.Drawing.Point(193, 38)
        Me.CompanyBox.Multiline = True
        Me.CompanyBox.Name = "tbNAME1"
        Me.CompanyBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.CompanyBox.Size = New System.Drawing.Size(510, 56)
        Me.CompanyBox.TabIndex = 1
        Me.CompanyBox.Tag = "txt_notrequired"
        '
        'EmailLabel
        '
        Me.EmailLabel.AutoSize = True
        Me.EmailLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailLabel.Location = New System.Drawing.Point(6, 295)
        Me.EmailLabel.Name = "Label1"
        Me.EmailLabel.Size = New System.Drawing.Size(124, 15)
        Me.EmailLabel.TabIndex = 30
        Me.EmailLabel.Text = "E-Mail Adresse:"
        '
        'FaxNumberLabel
        '
        Me.FaxNumberLabel.AutoSize = True
        Me.FaxNumberLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FaxNumberLabel.Location = New System.Drawing.Point(509, 231)
        Me.FaxNumberLabel.Name = "lblAnrede"
        Me.FaxNumberLabel.Size = New System.Drawing.Size(40, 15)
        Me.FaxNumberLabel.TabIndex = 28
        Me.FaxNumberLabel.Text = "Funk:"
        '
        'FaxAreaLabel
        '
        Me.FaxAreaLabel.AutoSize = True
        Me.FaxAreaLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FaxAreaLabel.Location = New System.Drawing.Point(425, 231)
        Me.FaxAreaLabel.Name = "lblVorname"
        Me.FaxAreaLabel.Size = New System.Drawing.Size(68, 15)
        Me.FaxAreaLabel.TabIndex = 26
        Me.FaxAreaLabel.Text = "Vorname:"
        '
        'lblTelefon
        '
        Me.lblTelefon.AutoSize = True
        Me.lblTelefon.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTelefon.Location = New System.Drawing.Point(265, 231)
        Me.lblTelefon.Name = "lblTelefon"
        Me.lblTelefon.Size = New System.Drawing.Size(65, 15)
        Me.lblTelefon.TabIndex = 24
        Me.lblTelefon.Text = "Telefon 2:"
        '
        'PhoneAreaLabel
        '
        Me.PhoneAreaLabel.AutoSize = True
        Me.PhoneAreaLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PhoneAreaLabel.Location = New System.Drawing.Point(190, 231)
        Me.PhoneAreaLabel.Name = "Label16"
        Me.PhoneAreaLabel.Size = New System.Drawing.Size(68, 15)
        Me.PhoneAreaLabel.TabIndex = 22
        Me.PhoneAreaLabel.Text = "Vorname:"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HintLabel.Location = New System.Drawing.Point(135, 253)
        Me.HintLabel.Name = "Label15"
        Me.HintLabel.Size = New System.Drawing.Size(15, 15)
        Me.HintLabel.TabIndex = 20
        Me.HintLabel.Text = "/"
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NameLabel.Location = New System.Drawing.Point(6, 253)
        Me.NameLabel.Name = "lblland"
        Me.NameLabel.Size = New System.Drawing.Size(65, 15)
        Me.NameLabel.TabIndex = 19
        Me.NameLabel.Text = "Land/Ort:"
        '
        'CityLabel
        '
        Me.CityLabel.AutoSize = True
        Me.CityLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CityLabel.Location = New System.Drawing.Point(509, 172)
        Me.CityLabel.Name = "Label13"
        Me.CityLabel.Size = New System.Drawing.Size(86, 15)
        Me.CityLabel.TabIndex = 17
        Me.CityLabel.Text = "Telefon Nr.:"
        '
        'PostcodeLabel
        '
        Me.PostcodeLabel.AutoSize = True
        Me.PostcodeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PostcodeLabel.Location = New System.Drawing.Point(361, 172)
        Me.PostcodeLabel.Name = "Label12"
        Me.PostcodeLabel.Size = New System.Drawing.Size(74, 15)
        Me.PostcodeLabel.TabIndex = 15
        Me.PostcodeLabel.Text = "Vorwahl Fax:"
        '
        'HouseNumberLabel
        '
        Me.HouseNumberLabel.AutoSize = True
        Me.HouseNumberLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HouseNumberLabel.Location = New System.Drawing.Point(265, 172)
        Me.HouseNumberLabel.Name = "Label10"
        Me.HouseNumberLabel.Size = New System.Drawing.Size(39, 15)
        Me.HouseNumberLabel.TabIndex = 13
        Me.HouseNumberLabel.Text = "Fax Nr.:"
        '
        'StreetLabel
        '
        Me.StreetLabel.AutoSize = True
        Me.StreetLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StreetLabel.Location = New System.Drawing.Point(190, 172)
        Me.StreetLabel.Name = "Label9"
        Me.StreetLabel.Size = New System.Drawing.Size(62, 15)
        Me.StreetLabel.TabIndex = 11
        Me.StreetLabel.Text = "Vorwahl:"
        '
        'CompanyLabel
        '
        Me.CompanyLabel.AutoSize = True
        Me.CompanyLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CompanyLabel.Location = New System.Drawing.Point(6, 196)
        Me.CompanyLabel.Name = "Label8"
        Me.CompanyLabel.Size = New System.Drawing.Size(122, 15)
        Me.CompanyLabel.TabIndex = 10
        Me.CompanyLabel.Text = "Kontaktperson:"
        '
        'lblPLZ
        '
        Me.lblPLZ.AutoSize = True
        Me.lblPLZ.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPLZ.Location = New System.Drawing.Point(6, 137)
        Me.lblPLZ.Name = "lblPLZ"
        Me.lblPLZ.Size = New System.Drawing.Size(129, 15)
        Me.lblPLZ.TabIndex = 5
        Me.lblPLZ.Text = "Land/Postleitzahl:"
        '
        'SalutationLabel
        '
        Me.SalutationLabel.AutoSize = True
        Me.SalutationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SalutationLabel.Location = New System.Drawing.Point(6, 103)
        Me.SalutationLabel.Name = "lblstadt"
        Me.SalutationLabel.Size = New System.Drawing.Size(134, 15)
        Me.SalutationLabel.TabIndex = 2
        Me.SalutationLabel.Text = "Strasse/Hausnummer:"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.Location = New System.Drawing.Point(6, 38)
        Me.TitleLabel.Name = "Label17"
        Me.TitleLabel.Size = New System.Drawing.Size(54, 15)
        Me.TitleLabel.TabIndex = 0
        Me.TitleLabel.Text = "Name 1:"
        '
        'LicenceInstallInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Name = "LicenceInstallInfo"
        Me.Size = New System.Drawing.Size(722, 420)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Button1 As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents lv_UserSug As ListView
    Friend WithEvents colData As ColumnHeader
    Friend WithEvents tbHousenummerZusatz As TextBox
    Friend WithEvents lblnr As Label
    Friend WithEvents cbFunc As ComboBox
    Friend WithEvents TitleCombo As ComboBox
    Friend WithEvents SalutationCombo As ComboBox
    Friend WithEvents CountryCombo As ComboBox
    Friend WithEvents EmailBox As TextBox
    Friend WithEvents FaxNumberBox As TextBox
    Friend WithEvents FaxAreaBox As TextBox
    Friend WithEvents tbAnrede As TextBox
    Friend WithEvents PhoneAreaBox As TextBox
    Friend WithEvents FamilyNameBox As TextBox
    Friend WithEvents FirstNameBox As TextBox
    Friend WithEvents CityBox As TextBox
    Friend WithEvents PostcodeBox As TextBox
    Friend WithEvents HouseNumberBox As TextBox
    Friend WithEvents StreetBox As TextBox
    Friend WithEvents CompanyBox As TextBox
    Friend WithEvents EmailLabel As Label
    Friend WithEvents FaxNumberLabel As Label
    Friend WithEvents FaxAreaLabel As Label
    Friend WithEvents lblTelefon As Label
    Friend WithEvents PhoneAreaLabel As Label
    Friend WithEvents HintLabel As Label
    Friend WithEvents NameLabel As Label
    Friend WithEvents CityLabel As Label
    Friend WithEvents PostcodeLabel As Label
    Friend WithEvents HouseNumberLabel As Label
    Friend WithEvents StreetLabel As Label
    Friend WithEvents CompanyLabel As Label
    Friend WithEvents lblPLZ As Label
    Friend WithEvents SalutationLabel As Label
    Friend WithEvents TitleLabel As Label
End Class
