<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSyntheseGraphAP
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSyntheseGraphAP))
        Me.UcGraphWPF_Histo_AP_PI = New Dordabex.ucGraphWPF_Histo_AP()
        Me.UcGraphWPF_Histo_AP_PD = New Dordabex.ucGraphWPF_Histo_AP()
        Me.UcGraphWPF_Histo_AP_PD2 = New Dordabex.ucGraphWPF_Histo_AP()
        Me.UcGraphWPF_Histo_AP_PD3 = New Dordabex.ucGraphWPF_Histo_AP()
        Me.UltraTabPageControl1 = New DevExpress.XtraTab.XtraTabPage()
        Me.lblExplicatifIJ = New System.Windows.Forms.Label()
        Me.GTrackBarIJ = New gTrackBar.gTrackBar()
        Me.UcGraphWPF_Histo_AP_IJ = New Dordabex.ucGraphWPF_Histo_AP()
        Me.lblPrecisionsRSI = New System.Windows.Forms.Label()
        Me.UltraTabPageControl2 = New DevExpress.XtraTab.XtraTabPage()
        Me.lblExplicatifPI = New System.Windows.Forms.Label()
        Me.GTrackBarPI = New gTrackBar.gTrackBar()
        Me.UltraTabPageControl3 = New DevExpress.XtraTab.XtraTabPage()
        Me.lblExplicatifPD = New System.Windows.Forms.Label()
        Me.GTrackBarPD = New gTrackBar.gTrackBar()
        Me.UltraTabPageControl4 = New DevExpress.XtraTab.XtraTabPage()
        Me.lblExplicatifFG = New System.Windows.Forms.Label()
        Me.GTrackBarFG = New gTrackBar.gTrackBar()
        Me.UcGraphWPF_Histo_AP_FG = New Dordabex.ucGraphWPF_Histo_AP()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.uTabCtlGraphiquesAP = New DevExpress.XtraTab.XtraTabControl()
        Me.UltraTabPageControl1.SuspendLayout()
        Me.UltraTabPageControl2.SuspendLayout()
        Me.UltraTabPageControl3.SuspendLayout()
        Me.UltraTabPageControl4.SuspendLayout()
        CType(Me.uTabCtlGraphiquesAP, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uTabCtlGraphiquesAP.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblExplicatifIJ
        '
        Me.lblExplicatifIJ.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExplicatifIJ.BackColor = System.Drawing.Color.White
        Me.lblExplicatifIJ.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplicatifIJ.ForeColor = System.Drawing.Color.Black
        Me.lblExplicatifIJ.Location = New System.Drawing.Point(8, 4)
        Me.lblExplicatifIJ.Name = "lblExplicatifIJ"
        Me.lblExplicatifIJ.Size = New System.Drawing.Size(815, 128)
        Me.lblExplicatifIJ.TabIndex = 22
        Me.lblExplicatifIJ.Text = resources.GetString("lblExplicatifIJ.Text")
        '
        'lblPrecisionsRSI
        '
        Me.lblPrecisionsRSI.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrecisionsRSI.ForeColor = System.Drawing.Color.Black
        Me.lblPrecisionsRSI.Location = New System.Drawing.Point(8, 526)
        Me.lblPrecisionsRSI.Name = "lblPrecisionsRSI"
        Me.lblPrecisionsRSI.Size = New System.Drawing.Size(815, 48)
        Me.lblPrecisionsRSI.AutoSize = False
        Me.lblPrecisionsRSI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrecisionsRSI.TabIndex = 23
        Me.lblPrecisionsRSI.Text = "* Les IJ sont attribuées à l’expiration d’un délai de carence de 3 jours."
        Me.lblPrecisionsRSI.Visible = False
        '
        'GTrackBarIJ
        '
        Me.GTrackBarIJ.AButColorA = System.Drawing.Color.Gray
        Me.GTrackBarIJ.AButColorB = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarIJ.AButColorBorder = System.Drawing.Color.DimGray
        Me.GTrackBarIJ.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GTrackBarIJ.ArrowColorDown = System.Drawing.SystemColors.Window
        Me.GTrackBarIJ.ArrowColorHover = System.Drawing.Color.Black
        Me.GTrackBarIJ.ArrowColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GTrackBarIJ.BackColor = System.Drawing.Color.White
        Me.GTrackBarIJ.BorderColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.BorderShow = True
        Me.GTrackBarIJ.BrushDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.GTrackBarIJ.BrushStyle = gTrackBar.gTrackBar.eBrushStyle.Dither
        Me.GTrackBarIJ.ChangeLarge = 10
        Me.GTrackBarIJ.ChangeSmall = 1
        Me.GTrackBarIJ.ColorDown = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarIJ.ColorDownBorder = System.Drawing.Color.DimGray
        Me.GTrackBarIJ.ColorDownHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarIJ.ColorHover = System.Drawing.Color.Gray
        Me.GTrackBarIJ.ColorHoverBorder = System.Drawing.Color.Silver
        Me.GTrackBarIJ.ColorHoverHiLt = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarIJ.ColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.ColorUpBorder = System.Drawing.Color.Silver
        Me.GTrackBarIJ.ColorUpHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarIJ.FloatValue = True
        Me.GTrackBarIJ.FloatValueFont = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarIJ.FloatValueFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.Label = ""
        Me.GTrackBarIJ.LabelAlighnment = System.Drawing.StringAlignment.Center
        Me.GTrackBarIJ.LabelColor = System.Drawing.Color.MediumBlue
        Me.GTrackBarIJ.LabelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarIJ.LabelPadding = New System.Windows.Forms.Padding(0)
        Me.GTrackBarIJ.LabelShow = False
        Me.GTrackBarIJ.Location = New System.Drawing.Point(763, 134)
        Me.GTrackBarIJ.Margin = New System.Windows.Forms.Padding(2)
        Me.GTrackBarIJ.MaxValue = 100
        Me.GTrackBarIJ.MinValue = 0
        Me.GTrackBarIJ.Name = "GTrackBarIJ"
        Me.GTrackBarIJ.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.GTrackBarIJ.ShowFocus = False
        Me.GTrackBarIJ.Size = New System.Drawing.Size(54, 367)
        Me.GTrackBarIJ.SliderCapEnd = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarIJ.SliderCapStart = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarIJ.SliderColorHigh = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.SliderColorLow = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.SliderFocalPt = CType(resources.GetObject("GTrackBarIJ.SliderFocalPt"), System.Drawing.PointF)
        Me.GTrackBarIJ.SliderHighlightPt = CType(resources.GetObject("GTrackBarIJ.SliderHighlightPt"), System.Drawing.PointF)
        Me.GTrackBarIJ.SliderImage = Nothing
        Me.GTrackBarIJ.SliderShape = gTrackBar.gTrackBar.eShape.Line
        Me.GTrackBarIJ.SliderSize = New System.Drawing.Size(25, 25)
        Me.GTrackBarIJ.SliderWidthHigh = 1
        Me.GTrackBarIJ.SliderWidthLow = 1
        Me.GTrackBarIJ.TabIndex = 20
        Me.GTrackBarIJ.TickColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.TickInterval = 10
        Me.GTrackBarIJ.TickType = gTrackBar.gTrackBar.eTickType.Value
        Me.GTrackBarIJ.TickWidth = 5
        Me.GTrackBarIJ.UpDownAutoWidth = True
        Me.GTrackBarIJ.UpDownShow = True
        Me.GTrackBarIJ.UpDownWidth = 30
        Me.GTrackBarIJ.Value = 100
        Me.GTrackBarIJ.ValueBox = gTrackBar.gTrackBar.eValueBox.None
        Me.GTrackBarIJ.ValueBoxBackColor = System.Drawing.Color.White
        Me.GTrackBarIJ.ValueBoxBorder = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.ValueBoxFont = New System.Drawing.Font("Arial", 8.25!)
        Me.GTrackBarIJ.ValueBoxFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarIJ.ValueBoxShape = gTrackBar.gTrackBar.eShape.Rectangle
        Me.GTrackBarIJ.ValueBoxSize = New System.Drawing.Size(30, 20)
        '
        'UcGraphWPF_Histo_AP_IJ
        '
        Me.UcGraphWPF_Histo_AP_IJ.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_IJ.Location = New System.Drawing.Point(4, 134)
        Me.UcGraphWPF_Histo_AP_IJ.Name = "UcGraphWPF_Histo_AP_IJ"
        Me.UcGraphWPF_Histo_AP_IJ.Size = New System.Drawing.Size(747, 388)
        Me.UcGraphWPF_Histo_AP_IJ.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_IJ.TabIndex = 4
        '
        'lblExplicatifPI
        '
        Me.lblExplicatifPI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExplicatifPI.BackColor = System.Drawing.Color.White
        Me.lblExplicatifPI.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplicatifPI.ForeColor = System.Drawing.Color.Black
        Me.lblExplicatifPI.Location = New System.Drawing.Point(14, 4)
        Me.lblExplicatifPI.Name = "lblExplicatifPI"
        Me.lblExplicatifPI.Size = New System.Drawing.Size(815, 116)
        Me.lblExplicatifPI.TabIndex = 23
        Me.lblExplicatifPI.Text = resources.GetString("lblExplicatifPI.Text")
        '
        'GTrackBarPI
        '
        Me.GTrackBarPI.AButColorA = System.Drawing.Color.Gray
        Me.GTrackBarPI.AButColorB = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPI.AButColorBorder = System.Drawing.Color.DimGray
        Me.GTrackBarPI.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GTrackBarPI.ArrowColorDown = System.Drawing.SystemColors.Window
        Me.GTrackBarPI.ArrowColorHover = System.Drawing.Color.Black
        Me.GTrackBarPI.ArrowColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GTrackBarPI.BackColor = System.Drawing.Color.White
        Me.GTrackBarPI.BorderColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.BorderShow = True
        Me.GTrackBarPI.BrushDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.GTrackBarPI.BrushStyle = gTrackBar.gTrackBar.eBrushStyle.Dither
        Me.GTrackBarPI.ChangeLarge = 10
        Me.GTrackBarPI.ChangeSmall = 1
        Me.GTrackBarPI.ColorDown = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPI.ColorDownBorder = System.Drawing.Color.DimGray
        Me.GTrackBarPI.ColorDownHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarPI.ColorHover = System.Drawing.Color.Gray
        Me.GTrackBarPI.ColorHoverBorder = System.Drawing.Color.Silver
        Me.GTrackBarPI.ColorHoverHiLt = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPI.ColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.ColorUpBorder = System.Drawing.Color.Silver
        Me.GTrackBarPI.ColorUpHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarPI.FloatValue = True
        Me.GTrackBarPI.FloatValueFont = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarPI.FloatValueFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.Label = ""
        Me.GTrackBarPI.LabelAlighnment = System.Drawing.StringAlignment.Center
        Me.GTrackBarPI.LabelColor = System.Drawing.Color.MediumBlue
        Me.GTrackBarPI.LabelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarPI.LabelPadding = New System.Windows.Forms.Padding(0)
        Me.GTrackBarPI.LabelShow = False
        Me.GTrackBarPI.Location = New System.Drawing.Point(763, 120)
        Me.GTrackBarPI.Margin = New System.Windows.Forms.Padding(2)
        Me.GTrackBarPI.MaxValue = 100
        Me.GTrackBarPI.MinValue = 0
        Me.GTrackBarPI.Name = "GTrackBarPI"
        Me.GTrackBarPI.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.GTrackBarPI.ShowFocus = False
        Me.GTrackBarPI.Size = New System.Drawing.Size(54, 367)
        Me.GTrackBarPI.SliderCapEnd = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarPI.SliderCapStart = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarPI.SliderColorHigh = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.SliderColorLow = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.SliderFocalPt = CType(resources.GetObject("GTrackBarPI.SliderFocalPt"), System.Drawing.PointF)
        Me.GTrackBarPI.SliderHighlightPt = CType(resources.GetObject("GTrackBarPI.SliderHighlightPt"), System.Drawing.PointF)
        Me.GTrackBarPI.SliderImage = Nothing
        Me.GTrackBarPI.SliderShape = gTrackBar.gTrackBar.eShape.Line
        Me.GTrackBarPI.SliderSize = New System.Drawing.Size(25, 25)
        Me.GTrackBarPI.SliderWidthHigh = 1
        Me.GTrackBarPI.SliderWidthLow = 1
        Me.GTrackBarPI.TabIndex = 21
        Me.GTrackBarPI.TickColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.TickInterval = 10
        Me.GTrackBarPI.TickType = gTrackBar.gTrackBar.eTickType.Value
        Me.GTrackBarPI.TickWidth = 5
        Me.GTrackBarPI.UpDownAutoWidth = True
        Me.GTrackBarPI.UpDownShow = True
        Me.GTrackBarPI.UpDownWidth = 30
        Me.GTrackBarPI.Value = 100
        Me.GTrackBarPI.ValueBox = gTrackBar.gTrackBar.eValueBox.None
        Me.GTrackBarPI.ValueBoxBackColor = System.Drawing.Color.White
        Me.GTrackBarPI.ValueBoxBorder = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.ValueBoxFont = New System.Drawing.Font("Arial", 8.25!)
        Me.GTrackBarPI.ValueBoxFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPI.ValueBoxShape = gTrackBar.gTrackBar.eShape.Rectangle
        Me.GTrackBarPI.ValueBoxSize = New System.Drawing.Size(30, 20)
        '
        'UcGraphWPF_Histo_AP_PI
        '
        Me.UcGraphWPF_Histo_AP_PI.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_PI.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_PI.Location = New System.Drawing.Point(4, 122)
        Me.UcGraphWPF_Histo_AP_PI.Name = "UcGraphWPF_Histo_AP_PI"
        Me.UcGraphWPF_Histo_AP_PI.Size = New System.Drawing.Size(747, 448)
        Me.UcGraphWPF_Histo_AP_PI.TabIndex = 4
        '
        'UcGraphWPF_Histo_AP_PD3
        '
        Me.UcGraphWPF_Histo_AP_PD3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_PD3.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_PD3.Location = New System.Drawing.Point(384, 320)
        Me.UcGraphWPF_Histo_AP_PD3.Name = "UcGraphWPF_Histo_AP_PD3"
        Me.UcGraphWPF_Histo_AP_PD3.Size = New System.Drawing.Size(370, 210)
        Me.UcGraphWPF_Histo_AP_PD3.TabIndex = 26
        '
        'UcGraphWPF_Histo_AP_PD2
        '
        Me.UcGraphWPF_Histo_AP_PD2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_PD2.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_PD2.Location = New System.Drawing.Point(384, 100)
        Me.UcGraphWPF_Histo_AP_PD2.Name = "UcGraphWPF_Histo_AP_PD2"
        Me.UcGraphWPF_Histo_AP_PD2.Size = New System.Drawing.Size(370, 210)
        Me.UcGraphWPF_Histo_AP_PD2.TabIndex = 26
        '
        'UcGraphWPF_Histo_AP_PD
        '
        Me.UcGraphWPF_Histo_AP_PD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_PD.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_PD.Location = New System.Drawing.Point(4, 100)
        Me.UcGraphWPF_Histo_AP_PD.Name = "UcGraphWPF_Histo_AP_PD"
        Me.UcGraphWPF_Histo_AP_PD.Size = New System.Drawing.Size(370, 440)
        Me.UcGraphWPF_Histo_AP_PD.TabIndex = 4
        '
        'lblExplicatifPD
        '
        Me.lblExplicatifPD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExplicatifPD.BackColor = System.Drawing.Color.White
        Me.lblExplicatifPD.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplicatifPD.ForeColor = System.Drawing.Color.Black
        Me.lblExplicatifPD.Location = New System.Drawing.Point(14, 4)
        Me.lblExplicatifPD.Name = "lblExplicatifPD"
        Me.lblExplicatifPD.Size = New System.Drawing.Size(815, 88)
        Me.lblExplicatifPD.TabIndex = 24
        Me.lblExplicatifPD.Text = resources.GetString("lblExplicatifPD.Text")
        '
        'GTrackBarPD
        '
        Me.GTrackBarPD.AButColorA = System.Drawing.Color.Gray
        Me.GTrackBarPD.AButColorB = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPD.AButColorBorder = System.Drawing.Color.DimGray
        Me.GTrackBarPD.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GTrackBarPD.ArrowColorDown = System.Drawing.SystemColors.Window
        Me.GTrackBarPD.ArrowColorHover = System.Drawing.Color.Black
        Me.GTrackBarPD.ArrowColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GTrackBarPD.BackColor = System.Drawing.Color.White
        Me.GTrackBarPD.BorderColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.BorderShow = True
        Me.GTrackBarPD.BrushDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.GTrackBarPD.BrushStyle = gTrackBar.gTrackBar.eBrushStyle.Dither
        Me.GTrackBarPD.ChangeLarge = 10
        Me.GTrackBarPD.ChangeSmall = 1
        Me.GTrackBarPD.ColorDown = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPD.ColorDownBorder = System.Drawing.Color.DimGray
        Me.GTrackBarPD.ColorDownHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarPD.ColorHover = System.Drawing.Color.Gray
        Me.GTrackBarPD.ColorHoverBorder = System.Drawing.Color.Silver
        Me.GTrackBarPD.ColorHoverHiLt = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarPD.ColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.ColorUpBorder = System.Drawing.Color.Silver
        Me.GTrackBarPD.ColorUpHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarPD.FloatValue = True
        Me.GTrackBarPD.FloatValueFont = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarPD.FloatValueFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.Label = ""
        Me.GTrackBarPD.LabelAlighnment = System.Drawing.StringAlignment.Center
        Me.GTrackBarPD.LabelColor = System.Drawing.Color.MediumBlue
        Me.GTrackBarPD.LabelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarPD.LabelPadding = New System.Windows.Forms.Padding(0)
        Me.GTrackBarPD.LabelShow = False
        Me.GTrackBarPD.Location = New System.Drawing.Point(763, 140)
        Me.GTrackBarPD.Margin = New System.Windows.Forms.Padding(2)
        Me.GTrackBarPD.MaxValue = 100
        Me.GTrackBarPD.MinValue = 0
        Me.GTrackBarPD.Name = "GTrackBarPD"
        Me.GTrackBarPD.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.GTrackBarPD.ShowFocus = False
        Me.GTrackBarPD.Size = New System.Drawing.Size(54, 367)
        Me.GTrackBarPD.SliderCapEnd = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarPD.SliderCapStart = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarPD.SliderColorHigh = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.SliderColorLow = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.SliderFocalPt = CType(resources.GetObject("GTrackBarPD.SliderFocalPt"), System.Drawing.PointF)
        Me.GTrackBarPD.SliderHighlightPt = CType(resources.GetObject("GTrackBarPD.SliderHighlightPt"), System.Drawing.PointF)
        Me.GTrackBarPD.SliderImage = Nothing
        Me.GTrackBarPD.SliderShape = gTrackBar.gTrackBar.eShape.Line
        Me.GTrackBarPD.SliderSize = New System.Drawing.Size(25, 25)
        Me.GTrackBarPD.SliderWidthHigh = 1
        Me.GTrackBarPD.SliderWidthLow = 1
        Me.GTrackBarPD.TabIndex = 21
        Me.GTrackBarPD.TickColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.TickInterval = 10
        Me.GTrackBarPD.TickType = gTrackBar.gTrackBar.eTickType.Value
        Me.GTrackBarPD.TickWidth = 5
        Me.GTrackBarPD.UpDownAutoWidth = True
        Me.GTrackBarPD.UpDownShow = True
        Me.GTrackBarPD.UpDownWidth = 30
        Me.GTrackBarPD.Value = 100
        Me.GTrackBarPD.ValueBox = gTrackBar.gTrackBar.eValueBox.None
        Me.GTrackBarPD.ValueBoxBackColor = System.Drawing.Color.White
        Me.GTrackBarPD.ValueBoxBorder = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.ValueBoxFont = New System.Drawing.Font("Arial", 8.25!)
        Me.GTrackBarPD.ValueBoxFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarPD.ValueBoxShape = gTrackBar.gTrackBar.eShape.Rectangle
        Me.GTrackBarPD.ValueBoxSize = New System.Drawing.Size(30, 20)
        '
        'lblExplicatifFG
        '
        Me.lblExplicatifFG.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblExplicatifFG.BackColor = System.Drawing.Color.White
        Me.lblExplicatifFG.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExplicatifFG.ForeColor = System.Drawing.Color.Black
        Me.lblExplicatifFG.Location = New System.Drawing.Point(8, 4)
        Me.lblExplicatifFG.Name = "lblExplicatifFG"
        Me.lblExplicatifFG.Size = New System.Drawing.Size(815, 128)
        Me.lblExplicatifFG.TabIndex = 22
        Me.lblExplicatifFG.Text = ""
        '
        'GTrackBarFG
        '
        Me.GTrackBarFG.AButColorA = System.Drawing.Color.Gray
        Me.GTrackBarFG.AButColorB = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarFG.AButColorBorder = System.Drawing.Color.DimGray
        Me.GTrackBarFG.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GTrackBarFG.ArrowColorDown = System.Drawing.SystemColors.Window
        Me.GTrackBarFG.ArrowColorHover = System.Drawing.Color.Black
        Me.GTrackBarFG.ArrowColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.GTrackBarFG.BackColor = System.Drawing.Color.White
        Me.GTrackBarFG.BorderColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.BorderShow = True
        Me.GTrackBarFG.BrushDirection = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal
        Me.GTrackBarFG.BrushStyle = gTrackBar.gTrackBar.eBrushStyle.Dither
        Me.GTrackBarFG.ChangeLarge = 10
        Me.GTrackBarFG.ChangeSmall = 1
        Me.GTrackBarFG.ColorDown = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarFG.ColorDownBorder = System.Drawing.Color.DimGray
        Me.GTrackBarFG.ColorDownHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarFG.ColorHover = System.Drawing.Color.Gray
        Me.GTrackBarFG.ColorHoverBorder = System.Drawing.Color.Silver
        Me.GTrackBarFG.ColorHoverHiLt = System.Drawing.Color.WhiteSmoke
        Me.GTrackBarFG.ColorUp = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.ColorUpBorder = System.Drawing.Color.Silver
        Me.GTrackBarFG.ColorUpHiLt = System.Drawing.Color.Gainsboro
        Me.GTrackBarFG.FloatValue = True
        Me.GTrackBarFG.FloatValueFont = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarFG.FloatValueFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.Label = ""
        Me.GTrackBarFG.LabelAlighnment = System.Drawing.StringAlignment.Center
        Me.GTrackBarFG.LabelColor = System.Drawing.Color.MediumBlue
        Me.GTrackBarFG.LabelFont = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold)
        Me.GTrackBarFG.LabelPadding = New System.Windows.Forms.Padding(0)
        Me.GTrackBarFG.LabelShow = False
        Me.GTrackBarFG.Location = New System.Drawing.Point(763, 134)
        Me.GTrackBarFG.Margin = New System.Windows.Forms.Padding(2)
        Me.GTrackBarFG.MaxValue = 100
        Me.GTrackBarFG.MinValue = 0
        Me.GTrackBarFG.Name = "GTrackBarFG"
        Me.GTrackBarFG.Orientation = System.Windows.Forms.Orientation.Vertical
        Me.GTrackBarFG.ShowFocus = False
        Me.GTrackBarFG.Size = New System.Drawing.Size(54, 367)
        Me.GTrackBarFG.SliderCapEnd = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarFG.SliderCapStart = System.Drawing.Drawing2D.LineCap.Round
        Me.GTrackBarFG.SliderColorHigh = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.SliderColorLow = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.SliderFocalPt = CType(resources.GetObject("GTrackBarFG.SliderFocalPt"), System.Drawing.PointF)
        Me.GTrackBarFG.SliderHighlightPt = CType(resources.GetObject("GTrackBarFG.SliderHighlightPt"), System.Drawing.PointF)
        Me.GTrackBarFG.SliderImage = Nothing
        Me.GTrackBarFG.SliderShape = gTrackBar.gTrackBar.eShape.Line
        Me.GTrackBarFG.SliderSize = New System.Drawing.Size(25, 25)
        Me.GTrackBarFG.SliderWidthHigh = 1
        Me.GTrackBarFG.SliderWidthLow = 1
        Me.GTrackBarFG.TabIndex = 20
        Me.GTrackBarFG.TickColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.TickInterval = 10
        Me.GTrackBarFG.TickType = gTrackBar.gTrackBar.eTickType.Value
        Me.GTrackBarFG.TickWidth = 5
        Me.GTrackBarFG.UpDownAutoWidth = True
        Me.GTrackBarFG.UpDownShow = True
        Me.GTrackBarFG.UpDownWidth = 30
        Me.GTrackBarFG.Value = 100
        Me.GTrackBarFG.ValueBox = gTrackBar.gTrackBar.eValueBox.None
        Me.GTrackBarFG.ValueBoxBackColor = System.Drawing.Color.White
        Me.GTrackBarFG.ValueBoxBorder = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.ValueBoxFont = New System.Drawing.Font("Arial", 8.25!)
        Me.GTrackBarFG.ValueBoxFontColor = System.Drawing.Color.FromArgb(CType(CType(135, Byte), Integer), CType(CType(136, Byte), Integer), CType(CType(138, Byte), Integer))
        Me.GTrackBarFG.ValueBoxShape = gTrackBar.gTrackBar.eShape.Rectangle
        Me.GTrackBarFG.ValueBoxSize = New System.Drawing.Size(30, 20)
        '
        'UcGraphWPF_Histo_AP_FG
        '
        Me.UcGraphWPF_Histo_AP_FG.BackColor = System.Drawing.Color.White
        Me.UcGraphWPF_Histo_AP_FG.Location = New System.Drawing.Point(4, 134)
        Me.UcGraphWPF_Histo_AP_FG.Name = "UcGraphWPF_Histo_AP_FG"
        Me.UcGraphWPF_Histo_AP_FG.Size = New System.Drawing.Size(747, 388)
        Me.UcGraphWPF_Histo_AP_FG.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcGraphWPF_Histo_AP_FG.TabIndex = 4
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 3000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 200
        '
        'uTabCtlGraphiquesAP
        '
        Me.uTabCtlGraphiquesAP.Appearance.BackColor = System.Drawing.Color.White
        Me.uTabCtlGraphiquesAP.Appearance.Options.UseBackColor = True
        Me.uTabCtlGraphiquesAP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.uTabCtlGraphiquesAP.Location = New System.Drawing.Point(0, 0)
        Me.uTabCtlGraphiquesAP.Name = "uTabCtlGraphiquesAP"
        Me.uTabCtlGraphiquesAP.Size = New System.Drawing.Size(850, 574)
        Me.uTabCtlGraphiquesAP.TabIndex = 5
        Me.uTabCtlGraphiquesAP.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.UltraTabPageControl1, Me.UltraTabPageControl2, Me.UltraTabPageControl3, Me.UltraTabPageControl4})
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.UltraTabPageControl1.Appearance.PageClient.Options.UseBackColor = True
        Me.UltraTabPageControl1.Controls.Add(Me.lblExplicatifIJ)
        Me.UltraTabPageControl1.Controls.Add(Me.GTrackBarIJ)
        Me.UltraTabPageControl1.Controls.Add(Me.UcGraphWPF_Histo_AP_IJ)
        Me.UltraTabPageControl1.Controls.Add(Me.lblPrecisionsRSI)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Text = "Indemnités journalières"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(831, 574)
        Me.UltraTabPageControl1.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraTabPageControl1.AutoScroll = True
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.UltraTabPageControl2.Appearance.PageClient.Options.UseBackColor = True
        Me.UltraTabPageControl2.Controls.Add(Me.lblExplicatifPI)
        Me.UltraTabPageControl2.Controls.Add(Me.GTrackBarPI)
        Me.UltraTabPageControl2.Controls.Add(Me.UcGraphWPF_Histo_AP_PI)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Text = "Prestations d'invalidité"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(831, 574)
        Me.UltraTabPageControl2.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraTabPageControl2.AutoScroll = True
        '
        'UltraTabPageControl3
        '
        Me.UltraTabPageControl3.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.UltraTabPageControl3.Appearance.PageClient.Options.UseBackColor = True
        Me.UltraTabPageControl3.Controls.Add(Me.UcGraphWPF_Histo_AP_PD3)
        Me.UltraTabPageControl3.Controls.Add(Me.UcGraphWPF_Histo_AP_PD2)
        Me.UltraTabPageControl3.Controls.Add(Me.UcGraphWPF_Histo_AP_PD)
        Me.UltraTabPageControl3.Controls.Add(Me.lblExplicatifPD)
        Me.UltraTabPageControl3.Controls.Add(Me.GTrackBarPD)
        Me.UltraTabPageControl3.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl3.Name = "UltraTabPageControl3"
        Me.UltraTabPageControl3.Text = "Prestations décès"
        Me.UltraTabPageControl3.Size = New System.Drawing.Size(831, 574)
        Me.UltraTabPageControl3.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraTabPageControl3.AutoScroll = True
        '
        'UltraTabPageControl4
        '
        Me.UltraTabPageControl4.Appearance.PageClient.BackColor = System.Drawing.Color.White
        Me.UltraTabPageControl4.Appearance.PageClient.Options.UseBackColor = True
        Me.UltraTabPageControl4.Controls.Add(Me.lblExplicatifFG)
        Me.UltraTabPageControl4.Controls.Add(Me.GTrackBarFG)
        Me.UltraTabPageControl4.Controls.Add(Me.UcGraphWPF_Histo_AP_FG)
        Me.UltraTabPageControl4.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabPageControl4.Name = "UltraTabPageControl4"
        Me.UltraTabPageControl4.Text = "Frais généraux"
        Me.UltraTabPageControl4.Size = New System.Drawing.Size(831, 574)
        Me.UltraTabPageControl4.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UltraTabPageControl4.AutoScroll = True
        '
        'ucSyntheseGraphAP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.uTabCtlGraphiquesAP)
        Me.DoubleBuffered = True
        Me.Name = "ucSyntheseGraphAP"
        Me.Size = New System.Drawing.Size(850, 574)
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.UltraTabPageControl3.ResumeLayout(False)
        Me.UltraTabPageControl4.ResumeLayout(False)
        CType(Me.uTabCtlGraphiquesAP, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uTabCtlGraphiquesAP.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents uTabCtlGraphiquesAP As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents UltraTabPageControl1 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UltraTabPageControl2 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UltraTabPageControl3 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UltraTabPageControl4 As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents UcGraphWPF_Histo_AP_IJ As ucGraphWPF_Histo_AP
    Friend WithEvents UcGraphWPF_Histo_AP_PI As ucGraphWPF_Histo_AP
    Friend WithEvents UcGraphWPF_Histo_AP_PD As ucGraphWPF_Histo_AP
    Friend WithEvents UcGraphWPF_Histo_AP_PD2 As ucGraphWPF_Histo_AP
    Friend WithEvents UcGraphWPF_Histo_AP_PD3 As ucGraphWPF_Histo_AP
    Friend WithEvents UcGraphWPF_Histo_AP_FG As ucGraphWPF_Histo_AP
    Friend WithEvents GTrackBarIJ As gTrackBar.gTrackBar
    Friend WithEvents lblExplicatifIJ As Label
    Friend WithEvents GTrackBarPI As gTrackBar.gTrackBar
    Friend WithEvents GTrackBarPD As gTrackBar.gTrackBar
    Friend WithEvents GTrackBarFG As gTrackBar.gTrackBar
    Friend WithEvents lblExplicatifPI As Label
    Friend WithEvents lblExplicatifPD As Label
    Friend WithEvents lblExplicatifFG As Label
    Friend WithEvents lblPrecisionsRSI As Label
End Class
