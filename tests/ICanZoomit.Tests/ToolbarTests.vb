''' <summary>
''' The floating toolbar as ShowToolBar opens it.
''' </summary>
Public Class ToolbarTests

    <Fact>
    Public Sub Toolbar_LoadsStacksItsGroupsAndBringsTheDrawingToolsBack()
        Using account As New TestAccount
            TestAccount.RunSta(
                Sub()
                    ' Each monitor's bounds, converted to WPF Rects, go into ScreenRectInfo before
                    ' the toolbar is built.
                    ScreenRectInfo = Forms.Screen.AllScreens.Select(Function(s) New Rect(s.Bounds.X, s.Bounds.Y, s.Bounds.Width, s.Bounds.Height)).ToArray
                    Dim bar As New toolBar
                    Dim rendered As New System.Windows.Threading.DispatcherFrame
                    AddHandler bar.ContentRendered, Sub() rendered.Continue = False
                    bar.Show()
                    ' PushFrame runs the dispatcher until ContentRendered clears Continue, so the
                    ' sizes asserted below come from a real layout pass.
                    System.Windows.Threading.Dispatcher.PushFrame(rendered)
                    Try
                        ' Idle: only the start and menu groups, under the top icon.
                        Assert.Equal(bar.topIcon.ActualHeight + 2 * 43, bar.Height, 3)

                        bar.StartMode()
                        ' UpdateLayout forces a new measure and arrange, so the visibilities and
                        ' layout slots reflect StartMode.
                        bar.UpdateLayout()
                        Assert.All(bar.grdButtonArea.Children.Cast(Of UIElement), Sub(g) Assert.Equal(Visibility.Visible, g.Visibility))
                        ' Start gives up its slot, so pause is the group's first button.
                        Assert.Equal(0, Primitives.LayoutInformation.GetLayoutSlot(bar.pause).X)
                    Finally
                        ' MyExit runs in Finally, so the window is closed even when an assertion
                        ' fails.
                        bar.MyExit()
                    End Try
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ReorderingGroup_TakesAnyKindOfButtonFirst()
        TestAccount.RunSta(
            Sub()
                Dim group As New toolbarGroupButton(True, False)
                Dim swatch As New colorButton With {.Name = "swatch"}
                Dim pen As New toolbarButton With {.Name = "pen"}
                ' The swatch is added before the pen, so the pen starts second.
                group.AddButton = swatch
                group.AddButton = pen
                group.MoveFirst(pen)
                Assert.Equal("pen", group.GetFirstButtonName)
                ' MoveFirst puts a toolbarButton ahead of a colorButton, and the swatch shifts
                ' from index 0 to index 1.
                Assert.Same(swatch, group.StackArea.Children(1))
            End Sub)
    End Sub

End Class
