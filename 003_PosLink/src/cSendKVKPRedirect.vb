' Spreads a "<type>.txt" file from the app path to the other tills. Start stores the type name
' and, when it is non-empty, runs DoProcess on a lowest-priority thread and returns at once.
' DoProcess reads the type from the field, so it uses whatever the latest Start call stored. It
' walks the cached ECR table: if the local file is missing it asks each other online ECR to delete
' its copy, otherwise it sends the file to each. It then always runs a SendKioskRedirect UDP job
' with the configured broadcast delay.
Imports System.Threading
Imports EposComms
Imports EposDatabase
Imports EposDatabase.cGlobalVariables


Public Class cSendKVKPRedirect

	Private m_szType As String = String.Empty
	Private m_objEngine As cEposEngine

	Public Sub Start(ByVal szType As String, ByRef objEngine As cEposEngine)

		m_szType = szType
		m_objEngine = objEngine

		' An empty type starts no thread, so no file is sent or deleted and no UDP job runs.
		If m_szType.Length <> 0 Then

			Dim objThread As Thread = Nothing

			objThread = New Thread(AddressOf DoProcess)
			objThread.Name = "SendKVKPRedirect"
			objThread.Priority = ThreadPriority.Lowest
			objThread.Start()

		End If
	End Sub

	Private Sub DoProcess()

		'delete all KVKP redirect files

		Dim szFileName As String = gblOptions.szAppPath & m_szType & ".txt"

		If cUtilities.FileExists(szFileName) = False Then

			Dim objTCP As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

			Dim objIRCFileECR As New cIRCFile
			Dim hshECRS As Hashtable = objIRCFileECR.GetCache(True)

			cUtilities.DeleteFile(szFileName)

			If (Not (hshECRS Is Nothing)) Then

				Dim objEnum As IDictionaryEnumerator = hshECRS.GetEnumerator

				While (objEnum.MoveNext() = True)

					Dim objEntry As DictionaryEntry = objEnum.Current
					Dim objECR As cECRRec = objEntry.Value

					If objECR IsNot Nothing Then

						' Skips offline ECRs and this till's own entry.
						If (objECR.OnLine = True) AndAlso (objECR.EcrNo <> gblOptions.cThisECR.EcrNo) Then

							If (objTCP.Connect(objECR, 16000) = True) Then

								objTCP.DeleteFile(m_szType & ".txt", Nothing, String.Empty)

							End If

							' Disconnect runs even when Connect failed, while the send branch
							' below disconnects only after a successful connect.
							objTCP.Disconnect()

						End If

					End If

				End While

			End If

			objIRCFileECR.Close()
			objIRCFileECR = Nothing

		Else

			Dim objTCP As New EposComms.cTCPClient2(gblOptions.szAppPath, gblOptions.cThisECR)

			Dim objIRCFileECR As New cIRCFile
			Dim hshECRS As Hashtable = objIRCFileECR.GetCache(True)

			If (Not (hshECRS Is Nothing)) Then

				Dim objEnum As IDictionaryEnumerator = hshECRS.GetEnumerator

				While (objEnum.MoveNext() = True)

					Dim objEntry As DictionaryEntry = objEnum.Current
					Dim objECR As cECRRec = objEntry.Value

					If objECR IsNot Nothing Then

						If (objECR.OnLine = True) AndAlso (objECR.EcrNo <> gblOptions.cThisECR.EcrNo) Then

							If (objTCP.Connect(objECR, 16000) = True) Then

								objTCP.SendFile(szFileName, Nothing, Nothing, String.Empty, False, objECR)

								objTCP.Disconnect()

							End If

						End If

					End If

				End While

			End If

			objIRCFileECR.Close()
			objIRCFileECR = Nothing

		End If

		cEposEngine.RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.SendKioskRedirect _
													, m_szType, gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.IRCBroadcastDelay), False, False, cLog.eLogType.None)

	End Sub
End Class
