' Offers three animation helpers that each run a WPF animation on an element and then call a
' caller-supplied callback with the element, or its name, and the end value. Just before starting,
' each helper stores its callback and arguments in module-level fields, and its Completed handler
' reads those fields. Because of this, starting the same kind again before the first one finishes
' replaces what the earlier completion reports. With FillBehavior.Stop, the property returns to
' its base value after the animation, so the callback is where a lasting final value gets set.
Imports System.Windows
Imports System.Windows.Media.Animation

Module WpfStoryBoard

    '******************************************************************
    '*  淡入淡出动画
    '* 
    '*  在这个过程中，ctl比如window可以移走隐藏，取决于callback中的处理
    '*  
    '******************************************************************
    Private FadeInOutCallback As Action(Of String, Double)
    Private FadeInOutOnjName As String
    Private FadeInOutEndValue As Double
    Public Sub FadeInOutAnimation(target As FrameworkElement, sValue As Double, eValue As Double, runSec As Double,
                                   callback As Action(Of String, Double), Optional behavior As FillBehavior = FillBehavior.Stop)
        Dim dblAnimation As DoubleAnimation = New DoubleAnimation()
        dblAnimation.From = sValue
        dblAnimation.To = eValue
        ' Acceleration of 0.1 and deceleration of 0.9 sum to 1. Motion speeds up over the first
        ' tenth of the duration and slows for the rest, with no constant-speed phase.
        dblAnimation.AccelerationRatio = 0.1
        dblAnimation.DecelerationRatio = 0.9
        dblAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
        dblAnimation.FillBehavior = behavior
        AddHandler dblAnimation.Completed, AddressOf FadeInOutAnimation_Completed

        ' The callback receives the element's Name, not the element itself.
        FadeInOutOnjName = target.Name
        FadeInOutEndValue = eValue
        FadeInOutCallback = callback
        ' BeginAnimation replaces any animation already running on the element's Opacity.
        target.BeginAnimation(FrameworkElement.OpacityProperty, dblAnimation)
    End Sub
    Private Sub FadeInOutAnimation_Completed(sender As Object, e As System.EventArgs)
        If (FadeInOutCallback <> Nothing) Then
            FadeInOutCallback.Invoke(FadeInOutOnjName, FadeInOutEndValue)
        End If
    End Sub

    '******************************************************************
    '*  Double动画
    '* 
    '*  注意，从值不要与当前值一致，否则完成无效动画，callback中的处理不会被执行
    '*  
    '******************************************************************
    Private DoubleCallback As Action(Of FrameworkElement, Double)
    Private DoubleObj As FrameworkElement
    Private DoubleEndValue As Double
    Public Sub DoubleAnimation(target As FrameworkElement, sValue As Double, eValue As Double, targetProperty As DependencyProperty, runSec As Double,
                                   callback As Action(Of FrameworkElement, Double))
        Dim dblAnimation As DoubleAnimation = New DoubleAnimation()
        dblAnimation.From = sValue
        dblAnimation.To = eValue
        dblAnimation.AccelerationRatio = 0.1
        dblAnimation.DecelerationRatio = 0.9
        dblAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
        dblAnimation.FillBehavior = FillBehavior.Stop
        AddHandler dblAnimation.Completed, AddressOf DoubleAnimation_Completed

        DoubleObj = target
        DoubleEndValue = eValue
        DoubleCallback = callback
        ' targetProperty must be a Double-typed dependency property for a DoubleAnimation to apply
        ' to it.
        target.BeginAnimation(targetProperty, dblAnimation)
    End Sub
    Private Sub DoubleAnimation_Completed(sender As Object, e As System.EventArgs)
        If (DoubleCallback <> Nothing) Then
            DoubleCallback.Invoke(DoubleObj, DoubleEndValue)
        End If
    End Sub

    '******************************************************************
    '*  storyboard回弹动画
    '* 
    '*  
    '*  
    '******************************************************************
    Private moveBoard_EndValue As Thickness
    Private moveBoardTargetName As String
    Private StoryBoardCallback As Action(Of String, Thickness)
    Public Sub StoryBoard_BackEase(targetCtlName As String, sValue As Thickness, eValue As Thickness, runSec As Double, ele As FrameworkElement,
                                   callback As Action(Of String, Thickness), Optional Amp As Double = 1, Optional sOpacity As Double = 0, Optional eOpacity As Double = 0)
        Dim marginAnimation As ThicknessAnimation = New ThicknessAnimation()
        ' With EaseInOut, BackEase pulls back slightly before moving and overshoots before
        ' settling, and Amp scales how far.
        Dim easing As BackEase = New BackEase()
        marginAnimation.From = sValue
        marginAnimation.To = eValue
        marginAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
        marginAnimation.FillBehavior = FillBehavior.Stop
        easing.EasingMode = EasingMode.EaseInOut
        easing.Amplitude = Amp
        marginAnimation.EasingFunction = easing
        ' The target is found by name, and the name is resolved in the name scope of ele when
        ' Begin(ele) runs.
        Storyboard.SetTargetName(marginAnimation, targetCtlName)
        Storyboard.SetTargetProperty(marginAnimation, New PropertyPath(FrameworkElement.MarginProperty))
        Dim sboard As Storyboard = New Storyboard
        AddHandler sboard.Completed, AddressOf StoryBoard_BackEase_Complete
        sboard.Children.Add(marginAnimation)

        ' Opacity is animated only when the two values differ. The defaults of 0 and 0 leave it
        ' out.
        If (sOpacity <> eOpacity) Then
            Dim OpacityAnimation As DoubleAnimation = New DoubleAnimation()
            OpacityAnimation.From = sOpacity
            OpacityAnimation.To = eOpacity
            OpacityAnimation.Duration = New Duration(TimeSpan.FromSeconds(runSec))
            OpacityAnimation.FillBehavior = FillBehavior.Stop
            OpacityAnimation.AccelerationRatio = 0.1
            OpacityAnimation.DecelerationRatio = 0.9
            Storyboard.SetTargetName(OpacityAnimation, targetCtlName)
            Storyboard.SetTargetProperty(OpacityAnimation, New PropertyPath(FrameworkElement.OpacityProperty))
            sboard.Children.Add(OpacityAnimation)
        End If

        moveBoard_EndValue = eValue
        moveBoardTargetName = targetCtlName
        StoryBoardCallback = callback
        sboard.Begin(ele)
    End Sub
    Private Sub StoryBoard_BackEase_Complete(sender As Object, e As System.EventArgs)
        If (StoryBoardCallback <> Nothing) Then
            StoryBoardCallback.Invoke(moveBoardTargetName, moveBoard_EndValue)
        End If
    End Sub

End Module
