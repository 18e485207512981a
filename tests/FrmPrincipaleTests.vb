' The in-process window tests share the named mutex and the X display, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs FrmPrincipale in the test process and drives Timer1 by pumping messages, as the running
''' program would.
''' </summary>
Public Class FrmPrincipaleTests

    <Fact>
    Public Sub NewWindowWaitsForTurboUpdate()
        Using frm As New FrmPrincipale()
            Assert.Equal("Mise à Jour de TurboUpdate", frm.Text)
            Assert.Equal("Attente de la fermeture du module TurboUpdate", frm.ListBox1.Items(0))
            Assert.True(frm.Timer1.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TickWhileTurboUpdateHoldsTheMutexCountsATry()
        ' The mutex is taken on its own thread because a mutex belongs to the thread that acquired
        ' it, so the form sees it as held by someone else.
        Dim held As New ManualResetEventSlim(), release As New ManualResetEventSlim()
        Dim holder As New Thread(Sub()
                                     Using turboUpdate As New Mutex(False, "{TurboUpdate - GarbeRo}")
                                         turboUpdate.WaitOne()
                                         held.Set()
                                         release.Wait()
                                         turboUpdate.ReleaseMutex()
                                     End Using
                                 End Sub)
        holder.Start()
        held.Wait()
        Try
            Using frm As New FrmPrincipale()
                ' Starting at 8 means only two ticks are needed: try 9 shows the text with a full
                ' stop, and try 10 shows it with " v2".
                frm.Nb_Essais = 8
                AttendreEssai(frm, 9)
                Assert.Equal("Attente de la fermeture du module TurboUpdate.", frm.ListBox1.Items(0))
                AttendreEssai(frm, 10)
                Assert.Equal("Attente de la fermeture du module TurboUpdate v2.", frm.ListBox1.Items(0))
                ' The message is replaced in place, so the list still holds one item.
                Assert.Equal(1, frm.ListBox1.Items.Count)
                Assert.False(frm.blnArretTimer1)
            End Using
        Finally
            ' The release must come before Join, or the holder thread never ends.
            release.Set()
            holder.Join()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheWindowStopsTheTimer()
        Dim frm As New FrmPrincipale()
        Dim timerAtClose As Boolean = True
        ' The handler reads Enabled during closing, before the form is disposed.
        AddHandler frm.FormClosed, Sub() timerAtClose = frm.Timer1.Enabled
        frm.Show()
        frm.Close()
        Assert.False(timerAtClose)
    End Sub

    ' Lets Timer1 tick, as the running program's message loop does, until the given try is counted.
    Private Shared Sub AttendreEssai(frm As FrmPrincipale, essai As Integer)
        ' The 10-second limit turns a try that is never counted into a failed assert instead of a
        ' hung test.
        Dim limite = Date.Now.AddSeconds(10)
        While frm.Nb_Essais < essai AndAlso Date.Now < limite
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.Equal(essai, frm.Nb_Essais)
    End Sub
End Class
