' Takes raw XML text from one station link and turns each message into a station status update or
' a tag observation, which it places on a shared outbound queue. The link's DataReceived event
' only appends text to a private bounded queue. ThreadMain drains that queue and passes each
' message to ProcessStationMessage, which dispatches on the root element name. Status updates are
' merged into the held StationStatus, and a StationStatusEvent is queued only when AnyStateChanges
' reports a difference. ThreadMain starts the link on entry and shuts it down on exit, while
' SetStationComm swaps links at any time.
Imports System.Threading
Imports System.Xml
Imports RenleTro
Imports RenleTro.CabineTRACK.Lordezo
Imports RenleTro.Threading
Imports RenleTro.Utility

Namespace CabineTRACK_Host_App
Public Class StationControl
	Inherits ThreadManager

	''' <summary>
	''' Upper bound on an idle wait: with no data and no shutdown signal, the loop still wakes every
	''' 30000 ms to recheck both.
	''' </summary>
	Protected Const WAKEUP_INTERVAL_MS As Integer = (30000)

	Protected mName As String
	Protected mStnConfig As StationConfig
	''' <summary>
	''' Last merged status; OnStationStatusUpdate compares against it before overwriting it in
	''' place.
	''' </summary>
	Protected mStnStatus As New StationStatus
	Protected mStnComm As StationComm
	''' <summary>
	''' Hands text from the event callback to the worker loop; capacity 1000 is set in the
	''' constructor.
	''' </summary>
	Protected mRxDataQueue As BlockingQueue(Of String)
	''' <summary>
	''' Shared with the owner and carries both StationStatusEvent and TagObservation objects, hence
	''' Object.
	''' </summary>
	Protected mDataQueue As BlockingQueue(Of Object)

	''' <summary>
	''' Subscribes to the link's events but does not start the link, since ThreadMain does that. All
	''' flags begin False, so the first report of an online station counts as a change.
	''' </summary>
	Public Sub New(StnComm As StationComm, StnConfig As StationConfig, DataQueue As BlockingQueue(Of Object))
		mStnComm = StnComm
		AddHandler mStnComm.ConnectionClosed, AddressOf mStnComm_ConnectionClosed
		AddHandler mStnComm.DataReceived, AddressOf mStnComm_DataReceived
		mStnConfig = StnConfig
		mDataQueue = DataQueue
		mName = String.Format("Station - {0}", StnConfig.Name)
		mStnStatus.IsOnLine = False
		mStnStatus.IsEnabled = False
		mStnStatus.IsRunning = False
		mStnStatus.ReaderIsOnLine = False
		' Created after the handlers are attached; data raised before this line takes the "not
		' defined" branch in mStnComm_DataReceived and is logged rather than queued.
		mRxDataQueue = New BlockingQueue(Of String)(1000)
	End Sub

	Public ReadOnly Property RemoteIPAddress As String
		Get
			Return mStnComm.RemoteIPAddress
		End Get
	End Property

	Public ReadOnly Property StationName As String
		Get
			Return mStnConfig.Name
		End Get
	End Property

	Public ReadOnly Property StnConfig As StationConfig
		Get
			Return mStnConfig
		End Get
	End Property

	Public ReadOnly Property Status As StationStatus
		Get
			Return mStnStatus
		End Get
	End Property

	Public Overrides ReadOnly Property Name As String
		Get
			Return mName
		End Get
	End Property

	Public Sub SetStationComm(StnComm As StationComm)
		' Object.Equals covers both the same instance and both being Nothing, so re-passing the
		' current link neither stops nor restarts it.
		If (Object.Equals(mStnComm, StnComm)) Then Return

		' Handlers are removed before Shutdown so nothing the old link raises while closing
		' reaches this station.
		If (mStnComm IsNot Nothing) Then
			RemoveHandler mStnComm.ConnectionClosed, AddressOf mStnComm_ConnectionClosed
			RemoveHandler mStnComm.DataReceived, AddressOf mStnComm_DataReceived
			mStnComm.Shutdown()
		End If

		mStnComm = StnComm
		AddHandler mStnComm.ConnectionClosed, AddressOf mStnComm_ConnectionClosed
		AddHandler mStnComm.DataReceived, AddressOf mStnComm_DataReceived
		' Starts the new link immediately, unlike the constructor path, where ThreadMain starts
		' it.
		mStnComm.Start()
	End Sub

	Public Sub UpdateStationConfig(StnConfig As StationConfig)
		' Later tag naming and status events read mStnConfig when they run, so they pick up the
		' new config.
		mStnConfig = StnConfig
	End Sub

	Protected Overrides Sub ThreadMain()
		Dim bExit As Boolean
		' WaitAny returns when either shutdown is signalled or the Rx queue's handle is set; its
		' return value is not used because the loop rechecks both anyway.
		Dim xHandles As WaitHandle() = {ShutdownHandle, mRxDataQueue.WaitHandle}

		bExit = False
		mStnComm.Start()

		Do
			Try
				' Handle Rx data
				Do Until mRxDataQueue.IsEmpty
					ProcessStationMessage(mRxDataQueue.Dequeue())
				Loop
				' Shutdown is checked only after the queue is drained, so messages already queued
				' are processed. Text arriving after the drain but before exit is not.
				If (ShutdownHandle.WaitOne(0, False)) Then
					bExit = True
				Else
					WaitHandle.WaitAny(xHandles, WAKEUP_INTERVAL_MS, False)
				End If
			Catch ex As Exception
				' Logging here keeps the loop alive if a dequeue or wait throws.
				Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.ThreadMain:  {0}", ex)
			End Try
		Loop Until bExit

		mStnComm.Shutdown()
	End Sub

	''' <summary>
	''' Works on a copy so OnStationStatusUpdate can compare old and new; only IsOnLine changes, and
	''' the other flags keep their last reported values.
	''' </summary>
	Protected Sub mStnComm_ConnectionClosed(sender As StationComm)
		Dim NewStatus As StationStatus = New StationStatus

		NewStatus.Copy(mStnStatus)
		NewStatus.IsOnLine = False
		OnStationStatusUpdate(NewStatus)
	End Sub

	''' <summary>
	''' Runs on whichever thread raises the event and only enqueues, leaving parsing to the worker
	''' loop. When Enqueue returns False the text is dropped after a warning.
	''' </summary>
	Protected Sub mStnComm_DataReceived(sender As StationComm, Data As String)
		If (mRxDataQueue Is Nothing = False) Then
			If (mRxDataQueue.Enqueue(Data) = False) Then
				Logger.Log(Logger.LogLevel.Warning, "StationControl.mStnComm_DataReceived --- Rx queue is full.")
			End If
		Else	' (mRxDataQueue Is Nothing = False)
			Logger.Log(Logger.LogLevel.Error, "StationControl.mStnComm_DataReceived --- Rx Data queue is not defined.")
		End If
	End Sub

	Protected Sub ProcessStationMessage(XmlMsg As String)
		Dim CurTime As DateTime = DateTime.Now
		Dim xmlDoc As XmlDocument

		If (XmlMsg Is Nothing = False) Then
			Try
				Dim MsgType As String
				Dim NewStatus As StationStatus
				Dim TagObs As TagObservation

				xmlDoc = New XmlDocument
				' With no resolver, LoadXml does not fetch external DTDs or entities.
				xmlDoc.XmlResolver = Nothing
				xmlDoc.LoadXml(XmlMsg)
				MsgType = xmlDoc.DocumentElement.Name
				' Names are compared case-sensitively. STATUS only marks the station online and
				' keeps other fields. ENVIRONS rebuilds the whole status. TAGDATA is parsed from
				' the raw string by the TagObservation constructor.
				If (MsgType = "STATUS") Then
					' Status
					NewStatus = New StationStatus
					NewStatus.Copy(mStnStatus)
					NewStatus.IsOnLine = True
					OnStationStatusUpdate(NewStatus)
				ElseIf (MsgType = "ENVIRONS") Then
					' Environs
					NewStatus = BuildStationStatus(xmlDoc)
					' A Nothing result from a failed parse is ignored by OnStationStatusUpdate, so
					' the held status stays as it was.
					OnStationStatusUpdate(NewStatus)
				ElseIf (MsgType = "TAGDATA") Then
					' Tag data
					TagObs = New TagObservation(XmlMsg)
					' An alias takes precedence; a config named "Dock1" with an empty alias labels
					' observations "Dock1".
					If (Not String.IsNullOrEmpty(mStnConfig.StationAlias)) Then
						TagObs.StationName = mStnConfig.StationAlias
					Else	' (Not String.IsNullOrEmpty(mStnConfig.StationAlias))
						TagObs.StationName = mStnConfig.Name
					End If	' (Not String.IsNullOrEmpty(mStnConfig.StationAlias))
					OnTagObservation(TagObs)
				Else
					Logger.Log(Logger.LogLevel.Warning, "CabineTRACK_Host_App.StationControl.ProcessStationMessage:  Invalid message type [ {0} ].", xmlDoc.DocumentElement.Name)
				End If
			Catch ex As Exception
				Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.ProcessStationMessage --- ERROR:  {0}", ex)
			End Try
		Else	' (XmlMsg Is Nothing = False)
			Logger.Log(Logger.LogLevel.Warning, "CabineTRACK_Host_App.StationControl.ProcessStationMessage:  XmlMsg is NULL.")
		End If	' (XmlMsg Is Nothing = False)
	End Sub

	Protected Sub OnStationStatusUpdate(NewStnStatus As StationStatus)
		If (NewStnStatus Is Nothing) Then Return

		' Built from the status held before the merge, because the Copy that follows overwrites
		' mStnStatus in place.
		Dim StnStatusEvent As StationStatusEvent = New StationStatusEvent(mStnConfig, mStnStatus, NewStnStatus)

		mStnStatus.Copy(NewStnStatus)
		' The held status is updated even when nothing changed; only the event depends on a
		' change.
		If (StnStatusEvent.AnyStateChanges()) Then
			OnStationStatusChanged(StnStatusEvent)
		End If
	End Sub

	Protected Sub OnStationStatusChanged(StnStatusEvent As StationStatusEvent)
		If (StnStatusEvent Is Nothing) Then Return

		If (mDataQueue Is Nothing = False) Then
			' A full queue loses the event, but the status is already merged. The same change is
			' therefore not reported again unless the state moves once more.
			If (mDataQueue.Enqueue(StnStatusEvent) = False) Then
				Logger.Log(Logger.LogLevel.Warning, "CabineTRACK_Host_App.StationControl.OnStationStatusChanged --- Data queue is full.  StationStatusEvent LOST.")
			End If
		Else	' (mDataQueue Is Nothing = False)
			Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.OnStationStatusChanged --- Data queue is not defined.")
		End If	' (mDataQueue Is Nothing = False)
	End Sub

	Protected Sub OnTagObservation(TagObs As TagObservation)
		If (TagObs Is Nothing) Then Return

		If (mDataQueue Is Nothing = False) Then
			If (mDataQueue.Enqueue(TagObs) = False) Then
				Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.OnTagObservation --- Data queue is full.  TagObs '{0}' LOST.", TagObs)
			End If
		Else	' (mDataQueue Is Nothing = False)
			Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.OnTagObservation --- Data queue is not defined.  TagObs '{0}' LOST.", TagObs)
		End If	' (mDataQueue Is Nothing = False)
	End Sub

	''' <summary>
	''' Any ENVIRON entry that is absent keeps the StationStatus default, not the previous value.
	''' IsOnLine comes from the link's connection state, not the message. A bad uptime becomes zero,
	''' but non-boolean flag text makes Boolean.Parse throw and the method return Nothing.
	''' </summary>
	Protected Function BuildStationStatus(XmlDoc As XmlDocument) As StationStatus
		If (XmlDoc Is Nothing) Then Return Nothing

		Dim Element As XmlNode
		Dim NewStatus As StationStatus
		Dim OutStatus As StationStatus

		Try
			NewStatus = New StationStatus
			NewStatus.IsOnLine = mStnComm.IsConnected

			Element = XmlDoc.SelectSingleNode("//ENVIRON[@name='uptime']")
			If (Element Is Nothing = False) Then
				Try
					NewStatus.UpTime = TimeSpan.Parse(Element.InnerText)
				Catch ex As Exception
					NewStatus.UpTime = TimeSpan.FromSeconds(0)
				End Try
			End If
			Element = XmlDoc.SelectSingleNode("//ENVIRON[@name='isEnabled']")
			If (Element Is Nothing = False) Then
				NewStatus.IsEnabled = Boolean.Parse(Element.InnerText)
			End If
			Element = XmlDoc.SelectSingleNode("//ENVIRON[@name='isRunning']")
			If (Element Is Nothing = False) Then
				NewStatus.IsRunning = Boolean.Parse(Element.InnerText)
			End If
			Element = XmlDoc.SelectSingleNode("//ENVIRON[@name='reader.isOnLine']")
			If (Element Is Nothing = False) Then
				NewStatus.ReaderIsOnLine = Boolean.Parse(Element.InnerText)
			End If
			OutStatus = NewStatus
		Catch ex As Exception
			Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.BuildStationStatus --- Failed to create new StationStatus object. {0}", ex)
			OutStatus = Nothing
		End Try

		Return OutStatus
	End Function

	''' <summary>
	''' The reading's time is backdated by its age: a Timestamp of 12:00:00.500 with Age_Millis of
	''' 250 gives 12:00:00.250.
	''' </summary>
	Protected Function BuildTagObservationFromTagData(Timestamp As DateTime, XmlDoc As XmlDocument) As TagObservation
		If (XmlDoc Is Nothing) Then Return Nothing

		Dim NewObs As TagObservation
		Dim OutObs As TagObservation
		Dim Element As XmlNode
		Dim dTemp As Double

		Try
			NewObs = New TagObservation

			Element = XmlDoc.SelectSingleNode("//Age_Millis")
			If (Element Is Nothing = False) Then
				dTemp = Double.Parse(Element.InnerText)
				NewObs.Timestamp = Timestamp.AddMilliseconds(-dTemp)
			Else	' (Element Is Nothing = False)
				NewObs.Timestamp = Timestamp
			End If	' (Element Is Nothing = False)

			Element = XmlDoc.SelectSingleNode("//TAGID")
			If (Element Is Nothing = False) Then
				NewObs.SetTagID(Element.InnerText)
			End If

			Element = XmlDoc.SelectSingleNode("//StationName")
			If (Element Is Nothing = False) Then
				NewObs.StationName = Element.InnerText
			Else	' (Element Is Nothing = False)
				' With no StationName element, a fixed placeholder label is used.
				NewObs.StationName = ("CabineTRACK_Host_App.StationControl")
			End If	' (Element Is Nothing = False)

			Element = XmlDoc.SelectSingleNode("//ReaderId")
			If (Element Is Nothing = False) Then
				NewObs.ReaderId = Integer.Parse(Element.InnerText)
			End If
			' A ReaderId of zero, whether parsed or left unset, becomes 1; Antenna below follows
			' the same rule.
			If (NewObs.ReaderId = 0) Then NewObs.ReaderId = 1
			Element = XmlDoc.SelectSingleNode("//Antenna")
			If (Element Is Nothing = False) Then
				NewObs.Antenna = Integer.Parse(Element.InnerText)
			End If
			If (NewObs.Antenna = 0) Then NewObs.Antenna = 1

			' The remaining fields are set explicitly, so each observation starts with no
			' location, user, codes or comment.
			NewObs.ObsType = TagObservation.ObservationType.UNKNOWN
			NewObs.Location = Nothing
			NewObs.UserId = Nothing
			NewObs.LocationCode = Nothing
			NewObs.DefectCode = Nothing
			NewObs.ProviderBasedScrap = False
			NewObs.Comment = Nothing

			OutObs = NewObs
		Catch ex As Exception
			Logger.Log(Logger.LogLevel.Error, "CabineTRACK_Host_App.StationControl.BuildTagObservationFromTagData --- Failed to create new TagObservation object. {0}", ex)
			OutObs = Nothing
		End Try

		Return OutObs
	End Function

End Class
End Namespace
