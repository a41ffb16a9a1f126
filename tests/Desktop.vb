<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms on one STA thread, as the program runs them, and answers each modal
''' box they show (message boxes, the About box) with Answer, keeping its caption and texts.
''' </summary>
Public Module Desktop

    ''' <summary>
    ''' Queue that test threads fill and the STA thread drains; the SyncLock on it also guards the
    ''' one-time start of that thread.
    ''' </summary>
    Private ReadOnly work As New BlockingCollection(Of Action)
    Private ui_thread As Thread

    ''' <summary>
    ''' Each answered box as its caption, a colon, then its controls' texts joined by spaces;
    ''' nothing here ever clears it.
    ''' </summary>
    Public ReadOnly Boxes As New List(Of String)
    Public Answer As DialogResult = DialogResult.OK

    Public Sub Run(ByVal action As Action)
        SyncLock work
            If ui_thread Is Nothing Then
                ui_thread = New Thread(AddressOf serve) With {.IsBackground = True}
                ui_thread.SetApartmentState(ApartmentState.STA)
                ui_thread.Start()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        ' Run blocks until the action has run on the STA thread, then rethrows any exception it
        ' threw with its own stack, so an Assert failing inside fails the calling test.
        Using done As New ManualResetEventSlim()
            work.Add(Sub()
                         Try
                             action()
                         Catch ex As Exception
                             failure = ex
                         End Try
                         done.Set()
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    Private Sub serve()
        ' A Forms timer ticks only while this thread pumps messages, which a modal box's own loop
        ' does, so each box an action opens is answered within about 100 ms; the webdata form is
        ' passed over since it closes itself.
        Dim answering As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answering.Tick, Sub()
                                       For Each box As Form In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not TypeOf f Is FSCollector.webdata).ToList()
                                           Boxes.Add(box.Text & ": " & String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text)))
                                           box.DialogResult = Answer
                                       Next
                                   End Sub
        answering.Start()
        ' Never completed, so this loop blocks on an empty queue for as long as the background
        ' thread lives.
        For Each action In work.GetConsumingEnumerable()
            action()
        Next
    End Sub

End Module
