Public Delegate Sub RunWorkerCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
''' <summary>
''' Distinct delegate types; not interchangeable with the System.ComponentModel delegates of
''' matching signature.
''' </summary>
Public Delegate Sub DoWorkEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
Public Delegate Sub ProgressChangedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
