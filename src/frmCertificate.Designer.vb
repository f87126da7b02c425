<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCertificate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblDate_val = New System.Windows.Forms.Label
        Me.lblNumber = New System.Windows.Forms.Label
        Me.lblNumber_val = New System.Windows.Forms.Label
        Me.lblSerial = New System.Windows.Forms.Label
        Me.lblSerial_val = New System.Windows.Forms.Label
        Me.lblManu = New System.Windows.Forms.Label
        Me.lblManu_val = New System.Windows.Forms.Label
        Me.lblModel = New System.Windows.Forms.Label
        Me.lblModel_val = New System.Windows.Forms.Label
        Me.lblStation = New System.Windows.Forms.Label
        Me.lblStation_val = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblUser_val = New System.Windows.Forms.Label
        Me.lblHeadGas = New System.Windows.Forms.Label
        Me.lblHeadRange = New System.Windows.Forms.Label
        Me.lblHeadBefore = New System.Windows.Forms.Label
        Me.lblHeadAfter = New System.Windows.Forms.Label
        Me.lblHeadCons = New System.Windows.Forms.Label
        Me.lblGas1 = New System.Windows.Forms.Label
        Me.lblGas1Range = New System.Windows.Forms.Label
        Me.lblGas1Before = New System.Windows.Forms.Label
        Me.lblGas1After = New System.Windows.Forms.Label
        Me.lblGas1Cons = New System.Windows.Forms.Label
        Me.lblGas2 = New System.Windows.Forms.Label
        Me.lblGas2Range = New System.Windows.Forms.Label
        Me.lblGas2Before = New System.Windows.Forms.Label
        Me.lblGas2After = New System.Windows.Forms.Label
        Me.lblGas2Cons = New System.Windows.Forms.Label
        Me.lblGas3 = New System.Windows.Forms.Label
        Me.lblGas3Range = New System.Windows.Forms.Label
        Me.lblGas3Before = New System.Windows.Forms.Label
        Me.lblGas3After = New System.Windows.Forms.Label
        Me.lblGas3Cons = New System.Windows.Forms.Label
        Me.lblGas4 = New System.Windows.Forms.Label
        Me.lblGas4Range = New System.Windows.Forms.Label
        Me.lblGas4Before = New System.Windows.Forms.Label
        Me.lblGas4After = New System.Windows.Forms.Label
        Me.lblGas4Cons = New System.Windows.Forms.Label
        Me.lblGas5 = New System.Windows.Forms.Label
        Me.lblGas5Range = New System.Windows.Forms.Label
        Me.lblGas5Before = New System.Windows.Forms.Label
        Me.lblGas5After = New System.Windows.Forms.Label
        Me.lblGas5Cons = New System.Windows.Forms.Label
        Me.lblGas6 = New System.Windows.Forms.Label
        Me.lblGas6Range = New System.Windows.Forms.Label
        Me.lblGas6Before = New System.Windows.Forms.Label
        Me.lblGas6After = New System.Windows.Forms.Label
        Me.lblGas6Cons = New System.Windows.Forms.Label
        Me.lblCapLABO_NAME = New System.Windows.Forms.Label
        Me.txtLABO_NAME = New System.Windows.Forms.TextBox
        Me.lblCapLABO_ADR = New System.Windows.Forms.Label
        Me.txtLABO_ADR = New System.Windows.Forms.TextBox
        Me.lblCapSTD = New System.Windows.Forms.Label
        Me.txtSTD = New System.Windows.Forms.TextBox
        Me.lblCapTRACE = New System.Windows.Forms.Label
        Me.txtTRACE = New System.Windows.Forms.TextBox
        Me.lblCapENV = New System.Windows.Forms.Label
        Me.txtENV = New System.Windows.Forms.TextBox
        Me.lblCapOBSERV = New System.Windows.Forms.Label
        Me.txtOBSERV = New System.Windows.Forms.TextBox
        Me.lblCapEXEC = New System.Windows.Forms.Label
        Me.txtEXEC = New System.Windows.Forms.TextBox
        Me.grpLanguage = New System.Windows.Forms.GroupBox
        Me.rdoEng = New System.Windows.Forms.RadioButton
        Me.rdoPor = New System.Windows.Forms.RadioButton
        Me.grpLayout = New System.Windows.Forms.GroupBox
        Me.rdoLeft = New System.Windows.Forms.RadioButton
        Me.rdoCenter = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.grpLanguage.SuspendLayout()
        Me.grpLayout.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(12, 12)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(140, 22)
        Me.lblDate.TabIndex = 0
        Me.lblDate.Text = "Date"
        '
        'lblDate_val
        '
        Me.lblDate_val.Location = New System.Drawing.Point(157, 12)
        Me.lblDate_val.Name = "lblDate_val"
        Me.lblDate_val.Size = New System.Drawing.Size(220, 22)
        Me.lblDate_val.TabIndex = 1
        Me.lblDate_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate_val.Text = ""
        '
        'lblNumber
        '
        Me.lblNumber.Location = New System.Drawing.Point(392, 12)
        Me.lblNumber.Name = "lblNumber"
        Me.lblNumber.Size = New System.Drawing.Size(140, 22)
        Me.lblNumber.TabIndex = 2
        Me.lblNumber.Text = "Certificate No."
        '
        'lblNumber_val
        '
        Me.lblNumber_val.Location = New System.Drawing.Point(537, 12)
        Me.lblNumber_val.Name = "lblNumber_val"
        Me.lblNumber_val.Size = New System.Drawing.Size(220, 22)
        Me.lblNumber_val.TabIndex = 3
        Me.lblNumber_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblNumber_val.Text = ""
        '
        'lblSerial
        '
        Me.lblSerial.Location = New System.Drawing.Point(12, 42)
        Me.lblSerial.Name = "lblSerial"
        Me.lblSerial.Size = New System.Drawing.Size(140, 22)
        Me.lblSerial.TabIndex = 4
        Me.lblSerial.Text = "Serial No."
        '
        'lblSerial_val
        '
        Me.lblSerial_val.Location = New System.Drawing.Point(157, 42)
        Me.lblSerial_val.Name = "lblSerial_val"
        Me.lblSerial_val.Size = New System.Drawing.Size(220, 22)
        Me.lblSerial_val.TabIndex = 5
        Me.lblSerial_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSerial_val.Text = ""
        '
        'lblManu
        '
        Me.lblManu.Location = New System.Drawing.Point(392, 42)
        Me.lblManu.Name = "lblManu"
        Me.lblManu.Size = New System.Drawing.Size(140, 22)
        Me.lblManu.TabIndex = 6
        Me.lblManu.Text = "Manufacturer"
        '
        'lblManu_val
        '
        Me.lblManu_val.Location = New System.Drawing.Point(537, 42)
        Me.lblManu_val.Name = "lblManu_val"
        Me.lblManu_val.Size = New System.Drawing.Size(220, 22)
        Me.lblManu_val.TabIndex = 7
        Me.lblManu_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblManu_val.Text = ""
        '
        'lblModel
        '
        Me.lblModel.Location = New System.Drawing.Point(12, 72)
        Me.lblModel.Name = "lblModel"
        Me.lblModel.Size = New System.Drawing.Size(140, 22)
        Me.lblModel.TabIndex = 8
        Me.lblModel.Text = "Model"
        '
        'lblModel_val
        '
        Me.lblModel_val.Location = New System.Drawing.Point(157, 72)
        Me.lblModel_val.Name = "lblModel_val"
        Me.lblModel_val.Size = New System.Drawing.Size(220, 22)
        Me.lblModel_val.TabIndex = 9
        Me.lblModel_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblModel_val.Text = ""
        '
        'lblStation
        '
        Me.lblStation.Location = New System.Drawing.Point(392, 72)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.Size = New System.Drawing.Size(140, 22)
        Me.lblStation.TabIndex = 10
        Me.lblStation.Text = "Station ID"
        '
        'lblStation_val
        '
        Me.lblStation_val.Location = New System.Drawing.Point(537, 72)
        Me.lblStation_val.Name = "lblStation_val"
        Me.lblStation_val.Size = New System.Drawing.Size(220, 22)
        Me.lblStation_val.TabIndex = 11
        Me.lblStation_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblStation_val.Text = ""
        '
        'lblUser
        '
        Me.lblUser.Location = New System.Drawing.Point(12, 102)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(140, 22)
        Me.lblUser.TabIndex = 12
        Me.lblUser.Text = "User ID"
        '
        'lblUser_val
        '
        Me.lblUser_val.Location = New System.Drawing.Point(157, 102)
        Me.lblUser_val.Name = "lblUser_val"
        Me.lblUser_val.Size = New System.Drawing.Size(220, 22)
        Me.lblUser_val.TabIndex = 13
        Me.lblUser_val.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUser_val.Text = ""
        '
        'lblHeadGas
        '
        Me.lblHeadGas.Location = New System.Drawing.Point(12, 140)
        Me.lblHeadGas.Name = "lblHeadGas"
        Me.lblHeadGas.Size = New System.Drawing.Size(110, 22)
        Me.lblHeadGas.TabIndex = 14
        Me.lblHeadGas.Text = "Gas"
        '
        'lblHeadRange
        '
        Me.lblHeadRange.Location = New System.Drawing.Point(126, 140)
        Me.lblHeadRange.Name = "lblHeadRange"
        Me.lblHeadRange.Size = New System.Drawing.Size(150, 22)
        Me.lblHeadRange.TabIndex = 15
        Me.lblHeadRange.Text = "Range"
        '
        'lblHeadBefore
        '
        Me.lblHeadBefore.Location = New System.Drawing.Point(280, 140)
        Me.lblHeadBefore.Name = "lblHeadBefore"
        Me.lblHeadBefore.Size = New System.Drawing.Size(150, 22)
        Me.lblHeadBefore.TabIndex = 16
        Me.lblHeadBefore.Text = "Before"
        '
        'lblHeadAfter
        '
        Me.lblHeadAfter.Location = New System.Drawing.Point(434, 140)
        Me.lblHeadAfter.Name = "lblHeadAfter"
        Me.lblHeadAfter.Size = New System.Drawing.Size(150, 22)
        Me.lblHeadAfter.TabIndex = 17
        Me.lblHeadAfter.Text = "After"
        '
        'lblHeadCons
        '
        Me.lblHeadCons.Location = New System.Drawing.Point(588, 140)
        Me.lblHeadCons.Name = "lblHeadCons"
        Me.lblHeadCons.Size = New System.Drawing.Size(170, 22)
        Me.lblHeadCons.TabIndex = 18
        Me.lblHeadCons.Text = "Concentration"
        '
        'lblGas1
        '
        Me.lblGas1.Location = New System.Drawing.Point(12, 166)
        Me.lblGas1.Name = "lblGas1"
        Me.lblGas1.Size = New System.Drawing.Size(110, 22)
        Me.lblGas1.TabIndex = 19
        Me.lblGas1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas1.Text = ""
        '
        'lblGas1Range
        '
        Me.lblGas1Range.Location = New System.Drawing.Point(126, 166)
        Me.lblGas1Range.Name = "lblGas1Range"
        Me.lblGas1Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas1Range.TabIndex = 20
        Me.lblGas1Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas1Range.Text = ""
        '
        'lblGas1Before
        '
        Me.lblGas1Before.Location = New System.Drawing.Point(280, 166)
        Me.lblGas1Before.Name = "lblGas1Before"
        Me.lblGas1Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas1Before.TabIndex = 21
        Me.lblGas1Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas1Before.Text = ""
        '
        'lblGas1After
        '
        Me.lblGas1After.Location = New System.Drawing.Point(434, 166)
        Me.lblGas1After.Name = "lblGas1After"
        Me.lblGas1After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas1After.TabIndex = 22
        Me.lblGas1After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas1After.Text = ""
        '
        'lblGas1Cons
        '
        Me.lblGas1Cons.Location = New System.Drawing.Point(588, 166)
        Me.lblGas1Cons.Name = "lblGas1Cons"
        Me.lblGas1Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas1Cons.TabIndex = 23
        Me.lblGas1Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas1Cons.Text = ""
        '
        'lblGas2
        '
        Me.lblGas2.Location = New System.Drawing.Point(12, 192)
        Me.lblGas2.Name = "lblGas2"
        Me.lblGas2.Size = New System.Drawing.Size(110, 22)
        Me.lblGas2.TabIndex = 24
        Me.lblGas2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas2.Text = ""
        '
        'lblGas2Range
        '
        Me.lblGas2Range.Location = New System.Drawing.Point(126, 192)
        Me.lblGas2Range.Name = "lblGas2Range"
        Me.lblGas2Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas2Range.TabIndex = 25
        Me.lblGas2Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas2Range.Text = ""
        '
        'lblGas2Before
        '
        Me.lblGas2Before.Location = New System.Drawing.Point(280, 192)
        Me.lblGas2Before.Name = "lblGas2Before"
        Me.lblGas2Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas2Before.TabIndex = 26
        Me.lblGas2Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas2Before.Text = ""
        '
        'lblGas2After
        '
        Me.lblGas2After.Location = New System.Drawing.Point(434, 192)
        Me.lblGas2After.Name = "lblGas2After"
        Me.lblGas2After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas2After.TabIndex = 27
        Me.lblGas2After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas2After.Text = ""
        '
        'lblGas2Cons
        '
        Me.lblGas2Cons.Location = New System.Drawing.Point(588, 192)
        Me.lblGas2Cons.Name = "lblGas2Cons"
        Me.lblGas2Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas2Cons.TabIndex = 28
        Me.lblGas2Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas2Cons.Text = ""
        '
        'lblGas3
        '
        Me.lblGas3.Location = New System.Drawing.Point(12, 218)
        Me.lblGas3.Name = "lblGas3"
        Me.lblGas3.Size = New System.Drawing.Size(110, 22)
        Me.lblGas3.TabIndex = 29
        Me.lblGas3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas3.Text = ""
        '
        'lblGas3Range
        '
        Me.lblGas3Range.Location = New System.Drawing.Point(126, 218)
        Me.lblGas3Range.Name = "lblGas3Range"
        Me.lblGas3Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas3Range.TabIndex = 30
        Me.lblGas3Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas3Range.Text = ""
        '
        'lblGas3Before
        '
        Me.lblGas3Before.Location = New System.Drawing.Point(280, 218)
        Me.lblGas3Before.Name = "lblGas3Before"
        Me.lblGas3Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas3Before.TabIndex = 31
        Me.lblGas3Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas3Before.Text = ""
        '
        'lblGas3After
        '
        Me.lblGas3After.Location = New System.Drawing.Point(434, 218)
        Me.lblGas3After.Name = "lblGas3After"
        Me.lblGas3After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas3After.TabIndex = 32
        Me.lblGas3After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas3After.Text = ""
        '
        'lblGas3Cons
        '
        Me.lblGas3Cons.Location = New System.Drawing.Point(588, 218)
        Me.lblGas3Cons.Name = "lblGas3Cons"
        Me.lblGas3Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas3Cons.TabIndex = 33
        Me.lblGas3Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas3Cons.Text = ""
        '
        'lblGas4
        '
        Me.lblGas4.Location = New System.Drawing.Point(12, 244)
        Me.lblGas4.Name = "lblGas4"
        Me.lblGas4.Size = New System.Drawing.Size(110, 22)
        Me.lblGas4.TabIndex = 34
        Me.lblGas4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas4.Text = ""
        '
        'lblGas4Range
        '
        Me.lblGas4Range.Location = New System.Drawing.Point(126, 244)
        Me.lblGas4Range.Name = "lblGas4Range"
        Me.lblGas4Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas4Range.TabIndex = 35
        Me.lblGas4Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas4Range.Text = ""
        '
        'lblGas4Before
        '
        Me.lblGas4Before.Location = New System.Drawing.Point(280, 244)
        Me.lblGas4Before.Name = "lblGas4Before"
        Me.lblGas4Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas4Before.TabIndex = 36
        Me.lblGas4Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas4Before.Text = ""
        '
        'lblGas4After
        '
        Me.lblGas4After.Location = New System.Drawing.Point(434, 244)
        Me.lblGas4After.Name = "lblGas4After"
        Me.lblGas4After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas4After.TabIndex = 37
        Me.lblGas4After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas4After.Text = ""
        '
        'lblGas4Cons
        '
        Me.lblGas4Cons.Location = New System.Drawing.Point(588, 244)
        Me.lblGas4Cons.Name = "lblGas4Cons"
        Me.lblGas4Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas4Cons.TabIndex = 38
        Me.lblGas4Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas4Cons.Text = ""
        '
        'lblGas5
        '
        Me.lblGas5.Location = New System.Drawing.Point(12, 270)
        Me.lblGas5.Name = "lblGas5"
        Me.lblGas5.Size = New System.Drawing.Size(110, 22)
        Me.lblGas5.TabIndex = 39
        Me.lblGas5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas5.Text = ""
        '
        'lblGas5Range
        '
        Me.lblGas5Range.Location = New System.Drawing.Point(126, 270)
        Me.lblGas5Range.Name = "lblGas5Range"
        Me.lblGas5Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas5Range.TabIndex = 40
        Me.lblGas5Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas5Range.Text = ""
        '
        'lblGas5Before
        '
        Me.lblGas5Before.Location = New System.Drawing.Point(280, 270)
        Me.lblGas5Before.Name = "lblGas5Before"
        Me.lblGas5Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas5Before.TabIndex = 41
        Me.lblGas5Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas5Before.Text = ""
        '
        'lblGas5After
        '
        Me.lblGas5After.Location = New System.Drawing.Point(434, 270)
        Me.lblGas5After.Name = "lblGas5After"
        Me.lblGas5After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas5After.TabIndex = 42
        Me.lblGas5After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas5After.Text = ""
        '
        'lblGas5Cons
        '
        Me.lblGas5Cons.Location = New System.Drawing.Point(588, 270)
        Me.lblGas5Cons.Name = "lblGas5Cons"
        Me.lblGas5Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas5Cons.TabIndex = 43
        Me.lblGas5Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas5Cons.Text = ""
        '
        'lblGas6
        '
        Me.lblGas6.Location = New System.Drawing.Point(12, 296)
        Me.lblGas6.Name = "lblGas6"
        Me.lblGas6.Size = New System.Drawing.Size(110, 22)
        Me.lblGas6.TabIndex = 44
        Me.lblGas6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas6.Text = ""
        '
        'lblGas6Range
        '
        Me.lblGas6Range.Location = New System.Drawing.Point(126, 296)
        Me.lblGas6Range.Name = "lblGas6Range"
        Me.lblGas6Range.Size = New System.Drawing.Size(150, 22)
        Me.lblGas6Range.TabIndex = 45
        Me.lblGas6Range.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas6Range.Text = ""
        '
        'lblGas6Before
        '
        Me.lblGas6Before.Location = New System.Drawing.Point(280, 296)
        Me.lblGas6Before.Name = "lblGas6Before"
        Me.lblGas6Before.Size = New System.Drawing.Size(150, 22)
        Me.lblGas6Before.TabIndex = 46
        Me.lblGas6Before.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas6Before.Text = ""
        '
        'lblGas6After
        '
        Me.lblGas6After.Location = New System.Drawing.Point(434, 296)
        Me.lblGas6After.Name = "lblGas6After"
        Me.lblGas6After.Size = New System.Drawing.Size(150, 22)
        Me.lblGas6After.TabIndex = 47
        Me.lblGas6After.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas6After.Text = ""
        '
        'lblGas6Cons
        '
        Me.lblGas6Cons.Location = New System.Drawing.Point(588, 296)
        Me.lblGas6Cons.Name = "lblGas6Cons"
        Me.lblGas6Cons.Size = New System.Drawing.Size(170, 22)
        Me.lblGas6Cons.TabIndex = 48
        Me.lblGas6Cons.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblGas6Cons.Text = ""
        '
        'lblCapLABO_NAME
        '
        Me.lblCapLABO_NAME.Location = New System.Drawing.Point(12, 335)
        Me.lblCapLABO_NAME.Name = "lblCapLABO_NAME"
        Me.lblCapLABO_NAME.Size = New System.Drawing.Size(140, 22)
        Me.lblCapLABO_NAME.TabIndex = 49
        Me.lblCapLABO_NAME.Text = "Laboratory"
        '
        'txtLABO_NAME
        '
        Me.txtLABO_NAME.Location = New System.Drawing.Point(157, 332)
        Me.txtLABO_NAME.Name = "txtLABO_NAME"
        Me.txtLABO_NAME.Size = New System.Drawing.Size(590, 27)
        Me.txtLABO_NAME.TabIndex = 50
        '
        'lblCapLABO_ADR
        '
        Me.lblCapLABO_ADR.Location = New System.Drawing.Point(12, 368)
        Me.lblCapLABO_ADR.Name = "lblCapLABO_ADR"
        Me.lblCapLABO_ADR.Size = New System.Drawing.Size(140, 22)
        Me.lblCapLABO_ADR.TabIndex = 51
        Me.lblCapLABO_ADR.Text = "Address"
        '
        'txtLABO_ADR
        '
        Me.txtLABO_ADR.Location = New System.Drawing.Point(157, 365)
        Me.txtLABO_ADR.Name = "txtLABO_ADR"
        Me.txtLABO_ADR.Size = New System.Drawing.Size(590, 27)
        Me.txtLABO_ADR.TabIndex = 52
        '
        'lblCapSTD
        '
        Me.lblCapSTD.Location = New System.Drawing.Point(12, 401)
        Me.lblCapSTD.Name = "lblCapSTD"
        Me.lblCapSTD.Size = New System.Drawing.Size(140, 22)
        Me.lblCapSTD.TabIndex = 53
        Me.lblCapSTD.Text = "Standard"
        '
        'txtSTD
        '
        Me.txtSTD.Location = New System.Drawing.Point(157, 398)
        Me.txtSTD.Name = "txtSTD"
        Me.txtSTD.Size = New System.Drawing.Size(590, 48)
        Me.txtSTD.TabIndex = 54
        Me.txtSTD.Multiline = True
        Me.txtSTD.AcceptsReturn = True
        Me.txtSTD.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'lblCapTRACE
        '
        Me.lblCapTRACE.Location = New System.Drawing.Point(12, 455)
        Me.lblCapTRACE.Name = "lblCapTRACE"
        Me.lblCapTRACE.Size = New System.Drawing.Size(140, 22)
        Me.lblCapTRACE.TabIndex = 55
        Me.lblCapTRACE.Text = "Traceability"
        '
        'txtTRACE
        '
        Me.txtTRACE.Location = New System.Drawing.Point(157, 452)
        Me.txtTRACE.Name = "txtTRACE"
        Me.txtTRACE.Size = New System.Drawing.Size(590, 48)
        Me.txtTRACE.TabIndex = 56
        Me.txtTRACE.Multiline = True
        Me.txtTRACE.AcceptsReturn = True
        Me.txtTRACE.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'lblCapENV
        '
        Me.lblCapENV.Location = New System.Drawing.Point(12, 509)
        Me.lblCapENV.Name = "lblCapENV"
        Me.lblCapENV.Size = New System.Drawing.Size(140, 22)
        Me.lblCapENV.TabIndex = 57
        Me.lblCapENV.Text = "Environment"
        '
        'txtENV
        '
        Me.txtENV.Location = New System.Drawing.Point(157, 506)
        Me.txtENV.Name = "txtENV"
        Me.txtENV.Size = New System.Drawing.Size(590, 48)
        Me.txtENV.TabIndex = 58
        Me.txtENV.Multiline = True
        Me.txtENV.AcceptsReturn = True
        Me.txtENV.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'lblCapOBSERV
        '
        Me.lblCapOBSERV.Location = New System.Drawing.Point(12, 563)
        Me.lblCapOBSERV.Name = "lblCapOBSERV"
        Me.lblCapOBSERV.Size = New System.Drawing.Size(140, 22)
        Me.lblCapOBSERV.TabIndex = 59
        Me.lblCapOBSERV.Text = "Observations"
        '
        'txtOBSERV
        '
        Me.txtOBSERV.Location = New System.Drawing.Point(157, 560)
        Me.txtOBSERV.Name = "txtOBSERV"
        Me.txtOBSERV.Size = New System.Drawing.Size(590, 68)
        Me.txtOBSERV.TabIndex = 60
        Me.txtOBSERV.Multiline = True
        Me.txtOBSERV.AcceptsReturn = True
        Me.txtOBSERV.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        '
        'lblCapEXEC
        '
        Me.lblCapEXEC.Location = New System.Drawing.Point(12, 637)
        Me.lblCapEXEC.Name = "lblCapEXEC"
        Me.lblCapEXEC.Size = New System.Drawing.Size(140, 22)
        Me.lblCapEXEC.TabIndex = 61
        Me.lblCapEXEC.Text = "Executor"
        '
        'txtEXEC
        '
        Me.txtEXEC.Location = New System.Drawing.Point(157, 634)
        Me.txtEXEC.Name = "txtEXEC"
        Me.txtEXEC.Size = New System.Drawing.Size(590, 27)
        Me.txtEXEC.TabIndex = 62
        '
        'grpLanguage
        '
        Me.grpLanguage.Controls.Add(Me.rdoPor)
        Me.grpLanguage.Controls.Add(Me.rdoEng)
        Me.grpLanguage.Location = New System.Drawing.Point(12, 671)
        Me.grpLanguage.Name = "grpLanguage"
        Me.grpLanguage.Size = New System.Drawing.Size(270, 60)
        Me.grpLanguage.TabIndex = 63
        Me.grpLanguage.Text = "Language"
        '
        'rdoEng
        '
        Me.rdoEng.AutoSize = True
        Me.rdoEng.Location = New System.Drawing.Point(12, 24)
        Me.rdoEng.Name = "rdoEng"
        Me.rdoEng.Size = New System.Drawing.Size(110, 23)
        Me.rdoEng.TabIndex = 64
        Me.rdoEng.Text = "English"
        Me.rdoEng.UseVisualStyleBackColor = True
        '
        'rdoPor
        '
        Me.rdoPor.AutoSize = True
        Me.rdoPor.Location = New System.Drawing.Point(140, 24)
        Me.rdoPor.Name = "rdoPor"
        Me.rdoPor.Size = New System.Drawing.Size(110, 23)
        Me.rdoPor.TabIndex = 65
        Me.rdoPor.Text = "Portuguese"
        Me.rdoPor.UseVisualStyleBackColor = True
        Me.rdoPor.Checked = True
        '
        'grpLayout
        '
        Me.grpLayout.Controls.Add(Me.rdoCenter)
        Me.grpLayout.Controls.Add(Me.rdoLeft)
        Me.grpLayout.Location = New System.Drawing.Point(290, 671)
        Me.grpLayout.Name = "grpLayout"
        Me.grpLayout.Size = New System.Drawing.Size(270, 60)
        Me.grpLayout.TabIndex = 66
        Me.grpLayout.Text = "Layout"
        '
        'rdoLeft
        '
        Me.rdoLeft.AutoSize = True
        Me.rdoLeft.Location = New System.Drawing.Point(12, 24)
        Me.rdoLeft.Name = "rdoLeft"
        Me.rdoLeft.Size = New System.Drawing.Size(110, 23)
        Me.rdoLeft.TabIndex = 67
        Me.rdoLeft.Text = "Left"
        Me.rdoLeft.UseVisualStyleBackColor = True
        Me.rdoLeft.Checked = True
        '
        'rdoCenter
        '
        Me.rdoCenter.AutoSize = True
        Me.rdoCenter.Location = New System.Drawing.Point(140, 24)
        Me.rdoCenter.Name = "rdoCenter"
        Me.rdoCenter.Size = New System.Drawing.Size(110, 23)
        Me.rdoCenter.TabIndex = 68
        Me.rdoCenter.Text = "Center"
        Me.rdoCenter.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(571, 697)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(85, 30)
        Me.btnOK.TabIndex = 69
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(662, 697)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(85, 30)
        Me.btnCancel.TabIndex = 70
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmCertificate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(760, 739)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpLayout)
        Me.Controls.Add(Me.grpLanguage)
        Me.Controls.Add(Me.txtEXEC)
        Me.Controls.Add(Me.lblCapEXEC)
        Me.Controls.Add(Me.txtOBSERV)
        Me.Controls.Add(Me.lblCapOBSERV)
        Me.Controls.Add(Me.txtENV)
        Me.Controls.Add(Me.lblCapENV)
        Me.Controls.Add(Me.txtTRACE)
        Me.Controls.Add(Me.lblCapTRACE)
        Me.Controls.Add(Me.txtSTD)
        Me.Controls.Add(Me.lblCapSTD)
        Me.Controls.Add(Me.txtLABO_ADR)
        Me.Controls.Add(Me.lblCapLABO_ADR)
        Me.Controls.Add(Me.txtLABO_NAME)
        Me.Controls.Add(Me.lblCapLABO_NAME)
        Me.Controls.Add(Me.lblGas6Cons)
        Me.Controls.Add(Me.lblGas6After)
        Me.Controls.Add(Me.lblGas6Before)
        Me.Controls.Add(Me.lblGas6Range)
        Me.Controls.Add(Me.lblGas6)
        Me.Controls.Add(Me.lblGas5Cons)
        Me.Controls.Add(Me.lblGas5After)
        Me.Controls.Add(Me.lblGas5Before)
        Me.Controls.Add(Me.lblGas5Range)
        Me.Controls.Add(Me.lblGas5)
        Me.Controls.Add(Me.lblGas4Cons)
        Me.Controls.Add(Me.lblGas4After)
        Me.Controls.Add(Me.lblGas4Before)
        Me.Controls.Add(Me.lblGas4Range)
        Me.Controls.Add(Me.lblGas4)
        Me.Controls.Add(Me.lblGas3Cons)
        Me.Controls.Add(Me.lblGas3After)
        Me.Controls.Add(Me.lblGas3Before)
        Me.Controls.Add(Me.lblGas3Range)
        Me.Controls.Add(Me.lblGas3)
        Me.Controls.Add(Me.lblGas2Cons)
        Me.Controls.Add(Me.lblGas2After)
        Me.Controls.Add(Me.lblGas2Before)
        Me.Controls.Add(Me.lblGas2Range)
        Me.Controls.Add(Me.lblGas2)
        Me.Controls.Add(Me.lblGas1Cons)
        Me.Controls.Add(Me.lblGas1After)
        Me.Controls.Add(Me.lblGas1Before)
        Me.Controls.Add(Me.lblGas1Range)
        Me.Controls.Add(Me.lblGas1)
        Me.Controls.Add(Me.lblHeadCons)
        Me.Controls.Add(Me.lblHeadAfter)
        Me.Controls.Add(Me.lblHeadBefore)
        Me.Controls.Add(Me.lblHeadRange)
        Me.Controls.Add(Me.lblHeadGas)
        Me.Controls.Add(Me.lblUser_val)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblStation_val)
        Me.Controls.Add(Me.lblStation)
        Me.Controls.Add(Me.lblModel_val)
        Me.Controls.Add(Me.lblModel)
        Me.Controls.Add(Me.lblManu_val)
        Me.Controls.Add(Me.lblManu)
        Me.Controls.Add(Me.lblSerial_val)
        Me.Controls.Add(Me.lblSerial)
        Me.Controls.Add(Me.lblNumber_val)
        Me.Controls.Add(Me.lblNumber)
        Me.Controls.Add(Me.lblDate_val)
        Me.Controls.Add(Me.lblDate)
        Me.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCertificate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calibration Certificate"
        Me.grpLanguage.ResumeLayout(False)
        Me.grpLanguage.PerformLayout()
        Me.grpLayout.ResumeLayout(False)
        Me.grpLayout.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblDate_val As System.Windows.Forms.Label
    Friend WithEvents lblNumber As System.Windows.Forms.Label
    Friend WithEvents lblNumber_val As System.Windows.Forms.Label
    Friend WithEvents lblSerial As System.Windows.Forms.Label
    Friend WithEvents lblSerial_val As System.Windows.Forms.Label
    Friend WithEvents lblManu As System.Windows.Forms.Label
    Friend WithEvents lblManu_val As System.Windows.Forms.Label
    Friend WithEvents lblModel As System.Windows.Forms.Label
    Friend WithEvents lblModel_val As System.Windows.Forms.Label
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents lblStation_val As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblUser_val As System.Windows.Forms.Label
    Friend WithEvents lblHeadGas As System.Windows.Forms.Label
    Friend WithEvents lblHeadRange As System.Windows.Forms.Label
    Friend WithEvents lblHeadBefore As System.Windows.Forms.Label
    Friend WithEvents lblHeadAfter As System.Windows.Forms.Label
    Friend WithEvents lblHeadCons As System.Windows.Forms.Label
    Friend WithEvents lblGas1 As System.Windows.Forms.Label
    Friend WithEvents lblGas1Range As System.Windows.Forms.Label
    Friend WithEvents lblGas1Before As System.Windows.Forms.Label
    Friend WithEvents lblGas1After As System.Windows.Forms.Label
    Friend WithEvents lblGas1Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas2 As System.Windows.Forms.Label
    Friend WithEvents lblGas2Range As System.Windows.Forms.Label
    Friend WithEvents lblGas2Before As System.Windows.Forms.Label
    Friend WithEvents lblGas2After As System.Windows.Forms.Label
    Friend WithEvents lblGas2Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas3 As System.Windows.Forms.Label
    Friend WithEvents lblGas3Range As System.Windows.Forms.Label
    Friend WithEvents lblGas3Before As System.Windows.Forms.Label
    Friend WithEvents lblGas3After As System.Windows.Forms.Label
    Friend WithEvents lblGas3Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas4 As System.Windows.Forms.Label
    Friend WithEvents lblGas4Range As System.Windows.Forms.Label
    Friend WithEvents lblGas4Before As System.Windows.Forms.Label
    Friend WithEvents lblGas4After As System.Windows.Forms.Label
    Friend WithEvents lblGas4Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas5 As System.Windows.Forms.Label
    Friend WithEvents lblGas5Range As System.Windows.Forms.Label
    Friend WithEvents lblGas5Before As System.Windows.Forms.Label
    Friend WithEvents lblGas5After As System.Windows.Forms.Label
    Friend WithEvents lblGas5Cons As System.Windows.Forms.Label
    Friend WithEvents lblGas6 As System.Windows.Forms.Label
    Friend WithEvents lblGas6Range As System.Windows.Forms.Label
    Friend WithEvents lblGas6Before As System.Windows.Forms.Label
    Friend WithEvents lblGas6After As System.Windows.Forms.Label
    Friend WithEvents lblGas6Cons As System.Windows.Forms.Label
    Friend WithEvents lblCapLABO_NAME As System.Windows.Forms.Label
    Friend WithEvents txtLABO_NAME As System.Windows.Forms.TextBox
    Friend WithEvents lblCapLABO_ADR As System.Windows.Forms.Label
    Friend WithEvents txtLABO_ADR As System.Windows.Forms.TextBox
    Friend WithEvents lblCapSTD As System.Windows.Forms.Label
    Friend WithEvents txtSTD As System.Windows.Forms.TextBox
    Friend WithEvents lblCapTRACE As System.Windows.Forms.Label
    Friend WithEvents txtTRACE As System.Windows.Forms.TextBox
    Friend WithEvents lblCapENV As System.Windows.Forms.Label
    Friend WithEvents txtENV As System.Windows.Forms.TextBox
    Friend WithEvents lblCapOBSERV As System.Windows.Forms.Label
    Friend WithEvents txtOBSERV As System.Windows.Forms.TextBox
    Friend WithEvents lblCapEXEC As System.Windows.Forms.Label
    Friend WithEvents txtEXEC As System.Windows.Forms.TextBox
    Friend WithEvents grpLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents rdoEng As System.Windows.Forms.RadioButton
    Friend WithEvents rdoPor As System.Windows.Forms.RadioButton
    Friend WithEvents grpLayout As System.Windows.Forms.GroupBox
    Friend WithEvents rdoLeft As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCenter As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
