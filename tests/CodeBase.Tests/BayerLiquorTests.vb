Imports System.Windows.Forms

''' <summary>
''' Bayer liquor entry (job 6): BayerLiquorEditForm opened the way the fluid command opens it,
''' driven like a user, with its message boxes answered.
''' </summary>
Public Class BayerLiquorTests

    ''' <summary>
    ''' Runs Open in the started program (demo option 1). Each time the edit form waits for the user, the next step sets
    ''' its boxes and clicks; each message box shown is recorded in Messages and closed.
    ''' </summary>
    Private Shared Function Drive(Open As Func(Of CFluid), ByRef Messages As List(Of String), ParamArray Steps() As Action(Of BayerLiquorEditForm)) As CFluid
        Dim result As CFluid = Nothing
        ' Each recorded message is every private String field of the message-box form joined with
        ' "|", so the tests check it with Contains rather than Equal.
        Dim shown As New List(Of String)
        Assert.Equal("", TestProgram.Run(
            Sub()
                TestProgram.SetUp(1)
                Dim nextStep As Integer = 0
                Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                AddHandler timer.Tick,
                    Sub()
                        ' Message boxes are looked for first on each tick, so a box raised by a
                        ' step is closed before the next step can run.
                        For Each f As Form In Application.OpenForms
                            If f.Visible AndAlso f.GetType.Name = "MessageBoxForm" Then
                                shown.Add(String.Join("|", f.GetType.GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) x.FieldType Is GetType(String)).Select(Function(x) CStr(x.GetValue(f)))))
                                f.Close()
                                Exit Sub
                            End If
                        Next
                        For Each f As Form In Application.OpenForms
                            Dim edit As BayerLiquorEditForm = TryCast(f, BayerLiquorEditForm)
                            If edit IsNot Nothing AndAlso edit.Visible Then
                                ' Posted, so the timer is free to answer the message box the step may raise.
                                Dim act As Action(Of BayerLiquorEditForm) = If(nextStep < Steps.Length, Steps(nextStep), Sub(e) e.BTN_Cancel.PerformClick())
                                ' Once the steps run out, each further showing of the form is
                                ' cancelled, so Open always returns.
                                nextStep += 1
                                edit.BeginInvoke(act, edit)
                                Exit Sub
                            End If
                        Next
                    End Sub
                timer.Start()
                ' Open shows the edit form modally on this thread; the timer ticks from that
                ' form's message loop.
                result = Open()
                timer.Stop()
            End Sub, False))
        ' Messages is set only after Run returns, so the caller sees every box shown during the
        ' whole drive.
        Messages = shown
        Return result
    End Function

    <Fact>
    Public Sub NewLiquorIsKeptFoundByNameAndEditedInTheForm()
        CustomFluids.Clear()
        CustomFluids.Add(New CFluid With {.FluidName = "Plant A"})
        Dim messages As List(Of String) = Nothing

        Dim liquor As CFluid = Drive(Function() EditBayerLiquor(Nothing), messages,
            Sub(f)
                f.TXT_FluidName.Text = "Liquor 2"
                f.TXT_BayerTA.Text = "250"
                f.TXT_BayerTC.Text = "180.5"
                f.TXT_BayerCl.Text = "4"
                f.BTN_OK.PerformClick()
            End Sub)

        Assert.Empty(messages)
        ' A name with a leading space and different case still finds the new liquor. The result is
        ' 2 because the liquor was added after "Plant A", which is CustomFluids(0).
        Assert.Equal(2, GetCustomFluidIndex(" liquor 2"))
        Assert.Same(liquor, CustomFluids(1))
        Assert.Equal(180.5!, liquor.BayerTC)

        Dim seenTC As String = Nothing, seenA As String = Nothing, nameLocked As Boolean
        Drive(Function() EditBayerLiquor(liquor), messages,
            Sub(f)
                seenTC = f.TXT_BayerTC.Text
                seenA = f.TXT_BayerA.Text
                nameLocked = f.TXT_FluidName.ReadOnly
                f.TXT_BayerTC.Text = "190"
                f.BTN_OK.PerformClick()
            End Sub)

        Assert.Equal("180.5", seenTC)
        ' A Bayer value never entered shows as an empty box, not as zero.
        Assert.Equal("", seenA)
        Assert.True(nameLocked)
        Assert.Equal(190.0!, liquor.BayerTC)
        ' Only TC was retyped in the second showing; TA keeps the 250 entered when the liquor was
        ' created.
        Assert.Equal(250.0!, liquor.BayerTA)
        Assert.Equal(2, CustomFluids.Count)
    End Sub

    <Fact>
    Public Sub WrongEntriesAreRefusedWithTheirMessage()
        CustomFluids.Clear()
        Dim existing As New CFluid With {.FluidName = "Plant A", .BayerTA = 200}
        CustomFluids.Add(existing)
        Dim messages As List(Of String) = Nothing

        ' The first step leaves the name empty, the second reuses "Plant A" in upper case, and the
        ' third gives a negative SO4. Each is refused and the form stays open; the fourth showing
        ' is cancelled, so nothing is returned.
        Dim added As CFluid = Drive(Function() EditBayerLiquor(Nothing), messages,
            Sub(f) f.BTN_OK.PerformClick(),
            Sub(f)
                f.TXT_FluidName.Text = "PLANT A"
                f.BTN_OK.PerformClick()
            End Sub,
            Sub(f)
                f.TXT_FluidName.Text = "Plant B"
                f.TXT_BayerSO4.Text = "-0.1"
                f.BTN_OK.PerformClick()
            End Sub)

        Assert.Null(added)
        ' One message per refused step, in step order.
        Assert.Equal(3, messages.Count)
        Assert.Contains("No name for the fluid was entered.", messages(0))
        Assert.Contains("already used", messages(1))
        Assert.Contains("valid 'SO4' value", messages(2))
        ' No refused or cancelled entry reaches CustomFluids.
        Assert.Equal(1, CustomFluids.Count)

        ' Editing keeps its own name: the duplicate check is for new liquors only.
        Assert.Same(existing, Drive(Function() EditBayerLiquor(existing), messages, Sub(f) f.BTN_OK.PerformClick()))
        Assert.Empty(messages)
    End Sub

End Class
