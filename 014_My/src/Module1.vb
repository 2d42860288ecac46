Imports ECTDbClassLibrary.ECTDatabaseServerCode
Imports LandaVik.System
Imports GallaNor.ECT32AgentLibrary
Imports LandaVik.Folders
Imports TorriRix.Dpi
Imports GallaDor.Xdb
Imports DatabaseComparison


Module Module1

	Sub Main()

	End Sub

End Module


Namespace My
	Partial Class MyApplication

#Region "Events"

		Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

			'si verifica se il servizio database funziona 
			'se non esiste il servizio esce senza fare nulla
			If CheckECTDbServiceMain("ECT", System.IO.Path.Combine(GET_Directory_Installation_ECT(""), "Bin")) Then

				If Environment.OSVersion.Version.Major >= 6 Then
					SetProcessDPIAware()
				End If

				' On False the process ends here, so the agent link below is never started.
				If SearchForDatabaseServerAndSetALocalOneIfMissing(True, False, DatabaseComparer.RemoteDeviceManagerStarter, DatabaseComparer.RemoteDeviceManager) = False Then
					'se il sistema di rilevazione server dbr non è più valido esco dopo averne fatto girare di nuovo uno
					End
				End If

				Inizializzazione32AgentRemoting(DatabaseComparer.Remotable32AgentStarter, DatabaseComparer.Remotable32Agent)
			Else
				' Cancelling keeps the main form from being created, and End then stops the
				' process at once.
				e.Cancel = True
				End


			End If

		End Sub

		Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance

			' Any other argument count, including none, is ignored. With one or two, each argument
			' is opened in turn.
			If e.CommandLine.Count = 1 Or e.CommandLine.Count = 2 Then
				For Each param As String In e.CommandLine
					DatabaseComparer.OpenDatabase(param)
				Next

			End If
		End Sub

#End Region

	End Class

End Namespace
