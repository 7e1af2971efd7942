<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucGraphOptimum
    Inherits System.Windows.Forms.UserControl

    'UserControl remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TextAnnotation1 As DevExpress.XtraCharts.TextAnnotation = New DevExpress.XtraCharts.TextAnnotation()
        Dim AnchorPoint1 As DevExpress.XtraCharts.ChartAnchorPoint = New DevExpress.XtraCharts.ChartAnchorPoint()
        Dim RelativePosition1 As DevExpress.XtraCharts.RelativePosition = New DevExpress.XtraCharts.RelativePosition()
        Dim TextAnnotation2 As DevExpress.XtraCharts.TextAnnotation = New DevExpress.XtraCharts.TextAnnotation()
        Dim ChartAnchorPoint1 As DevExpress.XtraCharts.ChartAnchorPoint = New DevExpress.XtraCharts.ChartAnchorPoint()
        Dim RelativePosition2 As DevExpress.XtraCharts.RelativePosition = New DevExpress.XtraCharts.RelativePosition()
        Dim XyDiagram1 As DevExpress.XtraCharts.XYDiagram = New DevExpress.XtraCharts.XYDiagram()
        Dim ConstantLine1 As DevExpress.XtraCharts.ConstantLine = New DevExpress.XtraCharts.ConstantLine()
        Dim ConstantLine2 As DevExpress.XtraCharts.ConstantLine = New DevExpress.XtraCharts.ConstantLine()
        Dim ConstantLine3 As DevExpress.XtraCharts.ConstantLine = New DevExpress.XtraCharts.ConstantLine()
        Dim Strip1 As DevExpress.XtraCharts.Strip = New DevExpress.XtraCharts.Strip()
        Dim RectangleGradientFillOptions1 As DevExpress.XtraCharts.RectangleGradientFillOptions = New DevExpress.XtraCharts.RectangleGradientFillOptions()
        Dim Strip2 As DevExpress.XtraCharts.Strip = New DevExpress.XtraCharts.Strip()
        Dim RectangleGradientFillOptions2 As DevExpress.XtraCharts.RectangleGradientFillOptions = New DevExpress.XtraCharts.RectangleGradientFillOptions()
        Dim Strip3 As DevExpress.XtraCharts.Strip = New DevExpress.XtraCharts.Strip()
        Dim RectangleGradientFillOptions3 As DevExpress.XtraCharts.RectangleGradientFillOptions = New DevExpress.XtraCharts.RectangleGradientFillOptions()
        Dim Strip4 As DevExpress.XtraCharts.Strip = New DevExpress.XtraCharts.Strip()
        Dim SecondaryAxisX1 As DevExpress.XtraCharts.SecondaryAxisX = New DevExpress.XtraCharts.SecondaryAxisX()
        Dim Series1 As DevExpress.XtraCharts.Series = New DevExpress.XtraCharts.Series()
        Dim PointSeriesLabel1 As DevExpress.XtraCharts.PointSeriesLabel = New DevExpress.XtraCharts.PointSeriesLabel()
        Dim SeriesPoint1 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("0", New Object() {126.0R})
        Dim SeriesPoint2 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("25", New Object() {130.0R})
        Dim SeriesPoint3 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("45", New Object() {134.0R})
        Dim SeriesPoint4 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("110", New Object() {143.0R})
        Dim SeriesPoint5 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("130", New Object() {142.0R})
        Dim SeriesPoint6 As DevExpress.XtraCharts.SeriesPoint = New DevExpress.XtraCharts.SeriesPoint("147", New Object() {142.0R})
        Dim SplineSeriesView1 As DevExpress.XtraCharts.SplineSeriesView = New DevExpress.XtraCharts.SplineSeriesView()
        Dim PointSeriesLabel2 As DevExpress.XtraCharts.PointSeriesLabel = New DevExpress.XtraCharts.PointSeriesLabel()
        Dim SplineSeriesView2 As DevExpress.XtraCharts.SplineSeriesView = New DevExpress.XtraCharts.SplineSeriesView()
        ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        chartCtrl = New DevExpress.XtraCharts.ChartControl()
        CType(chartCtrl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextAnnotation1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextAnnotation2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Strip1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Strip2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Strip3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Strip4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SecondaryAxisX1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Series1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PointSeriesLabel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SplineSeriesView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PointSeriesLabel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(SplineSeriesView2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolTip1
        '
        Me.ToolTip1.AutoPopDelay = 3000
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 200
        '
        'chartCtrl
        '
        AnchorPoint1.X = 348
        AnchorPoint1.Y = 54
        TextAnnotation1.AnchorPoint = AnchorPoint1
        TextAnnotation1.Border.Color = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        TextAnnotation1.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.[False]
        TextAnnotation1.Font = New System.Drawing.Font("Arial", 8.0!)
        TextAnnotation1.Name = "optimum"
        TextAnnotation1.RuntimeMoving = True
        TextAnnotation1.Shadow.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        TextAnnotation1.Shadow.Size = 3
        TextAnnotation1.Shadow.Visible = True
        RelativePosition1.Angle = -180.0R
        RelativePosition1.ConnectorLength = 100.550982093662R
        TextAnnotation1.ShapePosition = RelativePosition1
        TextAnnotation1.Text = "Rémunération Optimale" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "disponible : 143399 €" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "rémunération : 110000 €" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dividendes : 31315 €"
        TextAnnotation1.TextColor = System.Drawing.Color.Gray
        ChartAnchorPoint1.X = 191
        ChartAnchorPoint1.Y = 228
        TextAnnotation2.AnchorPoint = ChartAnchorPoint1
        TextAnnotation2.Border.Color = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        TextAnnotation2.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.[False]
        TextAnnotation2.Font = New System.Drawing.Font("Arial", 8.0!)
        TextAnnotation2.Name = "actuelle"
        TextAnnotation2.RuntimeMoving = True
        TextAnnotation2.Shadow.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        TextAnnotation2.Shadow.Size = 3
        TextAnnotation2.Shadow.Visible = True
        RelativePosition2.Angle = -252.134389939286R
        RelativePosition2.ConnectorLength = 100.0R
        TextAnnotation2.ShapePosition = RelativePosition2
        TextAnnotation2.Text = "Rémunération Actuelle" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "disponible : 133748 €" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "rémunération : " & _
    "45000 €" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dividendes : 76480 €"
        TextAnnotation2.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        chartCtrl.AnnotationRepository.AddRange(New DevExpress.XtraCharts.Annotation() {TextAnnotation1, TextAnnotation2})
        chartCtrl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        chartCtrl.BorderOptions.Visibility = DevExpress.Utils.DefaultBoolean.[True]
        XyDiagram1.AxisX.Color = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        ConstantLine1.AxisValueSerializable = "37"
        ConstantLine1.Color = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer))
        ConstantLine1.LegendText = "Plafond de sécurité sociale (PASS)"
        ConstantLine1.LineStyle.DashStyle = DevExpress.XtraCharts.DashStyle.Dash
        ConstantLine1.LineStyle.Thickness = 3
        ConstantLine1.Name = "linePASS"
        ConstantLine1.ShowBehind = True
        ConstantLine1.Title.Alignment = DevExpress.XtraCharts.ConstantLineTitleAlignment.Far
        ConstantLine1.Title.Antialiasing = True
        ConstantLine1.Title.Font = New System.Drawing.Font("Arial", 10.0!)
        ConstantLine1.Title.Text = "Plafond de sécurité sociale"
        ConstantLine1.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        ConstantLine2.AxisValueSerializable = "80"
        ConstantLine2.Color = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer))
        ConstantLine2.LineStyle.DashStyle = DevExpress.XtraCharts.DashStyle.Dash
        ConstantLine2.LineStyle.Thickness = 3
        ConstantLine2.Name = "line2"
        ConstantLine2.ShowBehind = True
        ConstantLine2.Title.Alignment = DevExpress.XtraCharts.ConstantLineTitleAlignment.Far
        ConstantLine2.Title.Antialiasing = True
        ConstantLine2.Title.Font = New System.Drawing.Font("Arial", 10.0!)
        ConstantLine2.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        ConstantLine3.AxisValueSerializable = "120"
        ConstantLine3.Color = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer))
        ConstantLine3.LineStyle.DashStyle = DevExpress.XtraCharts.DashStyle.Dash
        ConstantLine3.LineStyle.Thickness = 3
        ConstantLine3.Name = "line3"
        ConstantLine3.ShowBehind = True
        ConstantLine3.Title.Alignment = DevExpress.XtraCharts.ConstantLineTitleAlignment.Far
        ConstantLine3.Title.Antialiasing = True
        ConstantLine3.Title.Font = New System.Drawing.Font("Arial", 10.0!)
        ConstantLine3.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        XyDiagram1.AxisX.ConstantLines.AddRange(New DevExpress.XtraCharts.ConstantLine() {ConstantLine1, ConstantLine2, ConstantLine3})
        XyDiagram1.AxisX.Interlaced = True
        XyDiagram1.AxisX.Label.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.[False]
        XyDiagram1.AxisX.Label.Font = New System.Drawing.Font("Arial", 8.0!)
        XyDiagram1.AxisX.Label.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        XyDiagram1.AxisX.WholeRange.AlwaysShowZeroLevel = True
        XyDiagram1.AxisX.VisualRange.AutoSideMargins = True
        XyDiagram1.AxisX.WholeRange.AutoSideMargins = True
        Strip1.AxisLabelText = "Vos prestations progressent beaucoup"
        Strip1.Color = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Strip1.FillStyle.FillMode = DevExpress.XtraCharts.FillMode.Gradient
        RectangleGradientFillOptions1.Color2 = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        RectangleGradientFillOptions1.GradientMode = DevExpress.XtraCharts.RectangleGradientMode.LeftToRight
        Strip1.FillStyle.Options = RectangleGradientFillOptions1
        Strip1.LegendText = "Vos prestations progressent beaucoup"
        Strip1.MaxLimit.AxisValueSerializable = "37"
        Strip1.MinLimit.Enabled = False
        Strip1.Name = "stripAvantPASS"
        Strip2.AxisLabelText = "vos prestations progressent peu"
        Strip2.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Strip2.FillStyle.FillMode = DevExpress.XtraCharts.FillMode.Gradient
        RectangleGradientFillOptions2.Color2 = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        RectangleGradientFillOptions2.GradientMode = DevExpress.XtraCharts.RectangleGradientMode.LeftToRight
        Strip2.FillStyle.Options = RectangleGradientFillOptions2
        Strip2.LegendText = "vos prestations progressent peu"
        Strip2.MaxLimit.AxisValueSerializable = "80"
        Strip2.MinLimit.AxisValueSerializable = "37"
        Strip2.Name = "stripApresPASS"
        Strip3.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Strip3.FillStyle.FillMode = DevExpress.XtraCharts.FillMode.Gradient
        RectangleGradientFillOptions3.Color2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        RectangleGradientFillOptions3.GradientMode = DevExpress.XtraCharts.RectangleGradientMode.LeftToRight
        Strip3.FillStyle.Options = RectangleGradientFillOptions3
        Strip3.MaxLimit.AxisValueSerializable = "120"
        Strip3.MinLimit.AxisValueSerializable = "80"
        Strip3.Name = "strip3"
        Strip4.Color = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Strip4.MaxLimit.Enabled = False
        Strip4.MinLimit.AxisValueSerializable = "120"
        Strip4.Name = "strip4"
        XyDiagram1.AxisX.Strips.AddRange(New DevExpress.XtraCharts.Strip() {Strip1, Strip2, Strip3, Strip4})
        XyDiagram1.AxisX.Thickness = 2
        XyDiagram1.AxisX.Title.Font = New System.Drawing.Font("Arial", 12.0!)
        XyDiagram1.AxisX.Title.Text = "Rémunération (en k€)"
        XyDiagram1.AxisX.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        XyDiagram1.AxisX.Title.Visible = True
        XyDiagram1.AxisX.VisibleInPanesSerializable = "-1"
        XyDiagram1.AxisY.Label.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.[False]
        XyDiagram1.AxisY.Label.Font = New System.Drawing.Font("Arial", 8.0!)
        XyDiagram1.AxisY.Label.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        XyDiagram1.AxisY.WholeRange.AlwaysShowZeroLevel = True
        XyDiagram1.AxisY.VisualRange.AutoSideMargins = True
        XyDiagram1.AxisY.WholeRange.AutoSideMargins = True
        XyDiagram1.AxisY.Thickness = 2
        XyDiagram1.AxisY.Title.Font = New System.Drawing.Font("Arial", 12.0!)
        XyDiagram1.AxisY.Title.Text = "Revenu disponible (en k€)"
        XyDiagram1.AxisY.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        XyDiagram1.AxisY.Title.Visible = True
        XyDiagram1.AxisY.VisibleInPanesSerializable = "-1"
        XyDiagram1.DefaultPane.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        XyDiagram1.DefaultPane.BorderVisible = False
        XyDiagram1.DefaultPane.Shadow.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        XyDiagram1.DefaultPane.Shadow.Size = 3
        XyDiagram1.DefaultPane.Shadow.Visible = True
        XyDiagram1.DefaultPane.SizeInPixels = 502
        XyDiagram1.DefaultPane.SizeMode = DevExpress.XtraCharts.PaneSizeMode.UseSizeInPixels
        SecondaryAxisX1.Alignment = DevExpress.XtraCharts.AxisAlignment.Near
        SecondaryAxisX1.AxisID = 0
        SecondaryAxisX1.DateTimeScaleOptions.ScaleMode = DevExpress.XtraCharts.ScaleMode.Manual
        SecondaryAxisX1.Label.EnableAntialiasing = DevExpress.Utils.DefaultBoolean.[False]
        SecondaryAxisX1.Label.Font = New System.Drawing.Font("Arial", 8.0!)
        SecondaryAxisX1.Label.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        SecondaryAxisX1.Name = "axeDividendes"
        SecondaryAxisX1.WholeRange.AlwaysShowZeroLevel = False
        SecondaryAxisX1.VisualRange.Auto = False
        SecondaryAxisX1.VisualRange.MaxValueSerializable = "146"
        SecondaryAxisX1.VisualRange.MinValueSerializable = "-9"
        SecondaryAxisX1.VisualRange.AutoSideMargins = True
        SecondaryAxisX1.WholeRange.AutoSideMargins = True
        SecondaryAxisX1.Reverse = True
        SecondaryAxisX1.Thickness = 2
        SecondaryAxisX1.Title.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        SecondaryAxisX1.Title.Text = "Dividendes (k€)"
        SecondaryAxisX1.Title.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        SecondaryAxisX1.Title.Visible = True
        SecondaryAxisX1.VisibleInPanesSerializable = "-1"
        XyDiagram1.SecondaryAxesX.AddRange(New DevExpress.XtraCharts.SecondaryAxisX() {SecondaryAxisX1})
        chartCtrl.Diagram = XyDiagram1
        chartCtrl.Dock = System.Windows.Forms.DockStyle.Fill
        chartCtrl.Legend.AlignmentHorizontal = DevExpress.XtraCharts.LegendAlignmentHorizontal.Right
        chartCtrl.Legend.AlignmentVertical = DevExpress.XtraCharts.LegendAlignmentVertical.Bottom
        chartCtrl.Legend.Antialiasing = True
        chartCtrl.Legend.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        chartCtrl.Legend.Border.Thickness = 2
        chartCtrl.Legend.Font = New System.Drawing.Font("Arial", 9.0!)
        chartCtrl.Legend.Shadow.Color = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        chartCtrl.Legend.Shadow.Size = 3
        chartCtrl.Legend.Shadow.Visible = True
        chartCtrl.Legend.TextColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        chartCtrl.Location = New System.Drawing.Point(0, 0)
        chartCtrl.Name = "chartCtrl"
        chartCtrl.PaletteName = "Torveren"
        chartCtrl.PaletteRepository.Add("Torveren", New DevExpress.XtraCharts.Palette("Torveren", DevExpress.XtraCharts.PaletteScaleMode.Repeat, New DevExpress.XtraCharts.PaletteEntry() {New DevExpress.XtraCharts.PaletteEntry(System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(161, Byte), Integer), CType(CType(154, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(161, Byte), Integer), CType(CType(154, Byte), Integer))), New DevExpress.XtraCharts.PaletteEntry(System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer)))}))
        PointSeriesLabel1.LineVisibility = DevExpress.Utils.DefaultBoolean.[False]
        PointSeriesLabel1.TextPattern = "{A} k€: {V} k€"
        Series1.Label = PointSeriesLabel1
        Series1.LabelsVisibility = DevExpress.Utils.DefaultBoolean.[True]
        Series1.LegendTextPattern = "{A} k€: {V} kE"
        Series1.LegendText = "Courbe du revenu disponible"
        Series1.Name = "serieRevenuDispo"
        Series1.Points.AddRange(New DevExpress.XtraCharts.SeriesPoint() {SeriesPoint1, SeriesPoint2, SeriesPoint3, SeriesPoint4, SeriesPoint5, SeriesPoint6})
        Series1.SynchronizePointOptions = False
        Series1.TopNOptions.Mode = DevExpress.XtraCharts.TopNMode.ThresholdValue
        SplineSeriesView1.LineMarkerOptions.BorderColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(142, Byte), Integer), CType(CType(0, Byte), Integer))
        SplineSeriesView1.LineMarkerOptions.Color = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(0, Byte), Integer))
        SplineSeriesView1.LineMarkerOptions.Kind = DevExpress.XtraCharts.MarkerKind.Star
        SplineSeriesView1.LineMarkerOptions.Size = 15
        SplineSeriesView1.LineMarkerOptions.StarPointCount = 4
        SplineSeriesView1.LineStyle.Thickness = 1
        SplineSeriesView1.LineTensionPercent = 75
        SplineSeriesView1.MarkerVisibility = DevExpress.Utils.DefaultBoolean.[False]
        Series1.View = SplineSeriesView1
        chartCtrl.SeriesSerializable = New DevExpress.XtraCharts.Series() {Series1}
        PointSeriesLabel2.LineVisibility = DevExpress.Utils.DefaultBoolean.[False]
        chartCtrl.SeriesTemplate.Label = PointSeriesLabel2
        chartCtrl.SeriesTemplate.View = SplineSeriesView2
        chartCtrl.Size = New System.Drawing.Size(779, 400)
        chartCtrl.TabIndex = 0
        '
        'ucGraphOptimum
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.chartCtrl)
        Me.DoubleBuffered = True
        Me.Name = "ucGraphOptimum"
        Me.Size = New System.Drawing.Size(779, 400)
        CType(TextAnnotation1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextAnnotation2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Strip1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Strip2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Strip3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Strip4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SecondaryAxisX1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(XyDiagram1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PointSeriesLabel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SplineSeriesView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Series1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PointSeriesLabel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(SplineSeriesView2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(chartCtrl, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chartCtrl As DevExpress.XtraCharts.ChartControl

End Class
