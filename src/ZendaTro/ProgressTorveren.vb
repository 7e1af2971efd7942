Public Class ProgressTorveren

    ''' <summary>
    ''' Drives the animation, and WithEvents lets cycle_Tick handle its Tick event.
    ''' </summary>
    Private WithEvents cycle As Timer
    Private nombreImages As Integer = 17
    ''' <summary>
    ''' Frames are resources named telechargement01 to telechargement17, and this index selects the
    ''' one currently shown.
    ''' </summary>
    Private indexImageCourante As Integer = 2
    Private cycleDescendant As Boolean = False

    Private _CycleSpeed As Integer = 100
    <ComponentModel.CategoryAttribute("Behavior")>
    Public Property CycleSpeed() As Integer
        Get
            Return _CycleSpeed
        End Get
        Set(ByVal value As Integer)
            ' The new interval is applied immediately when the timer already exists.
            _CycleSpeed = value
            If Not cycle Is Nothing Then
                cycle.Interval = value
            End If
        End Set
    End Property

    Private _IndexImageDepart As Integer = 2
    <ComponentModel.CategoryAttribute("Behavior")>
    Public Property IndexImageDepart() As Integer
        Get
            Return _IndexImageDepart
        End Get
        Set(ByVal value As Integer)
            ' Values below 2 fall back to 2, and no upper bound is applied.
            If value > 1 Then
                _IndexImageDepart = value
                indexImageCourante = value
            Else
                _IndexImageDepart = 2
                indexImageCourante = 2
            End If
        End Set
    End Property

    Public Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        cycle = New Timer
        cycle.Interval = _CycleSpeed
        ' The timer runs only while the control is enabled.
        cycle.Enabled = Me.Enabled

        Me.Size = New Size(136, 258)
        ' Index 2 formats as "02", giving the resource name telechargement02.
        Me.BackgroundImage = My.Resources.ResourceManager.GetObject("telechargement" & _IndexImageDepart.ToString("00"))
    End Sub

    Private Sub cycle_Tick(sender As Object, e As EventArgs) Handles cycle.Tick
        ' The index moves back and forth. Starting from 2, it rises to 17, and the tick at 17
        ' flips direction and shows 16. It then falls to 1, where the next tick flips again and
        ' shows 2.
        If indexImageCourante >= nombreImages OrElse indexImageCourante = 1 Then cycleDescendant = Not cycleDescendant
        If cycleDescendant Then
            indexImageCourante -= 1
        Else
            indexImageCourante += 1
        End If

        Dim ancienneImage As Image = Me.BackgroundImage
        Me.BackgroundImage = My.Resources.ResourceManager.GetObject("telechargement" & indexImageCourante.ToString("00"))
        If ancienneImage IsNot Nothing Then ancienneImage.Dispose()

    End Sub

    Private Sub ProgressTorveren_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not cycle Is Nothing Then
            cycle.Stop()
            cycle.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Disabling the control shows the start frame and stops the timer. indexImageCourante is kept,
    ''' so re-enabling resumes from where the animation stopped.
    ''' </summary>
    Protected Overrides Sub OnEnabledChanged(e As System.EventArgs)
        MyBase.OnEnabledChanged(e)

        If Not Me.Enabled Then
            Me.BackgroundImage = My.Resources.ResourceManager.GetObject("telechargement" & _IndexImageDepart.ToString("00"))
        End If

        cycle.Enabled = Me.Enabled
    End Sub
End Class
