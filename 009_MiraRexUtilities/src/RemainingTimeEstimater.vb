Imports System.Globalization
Imports System.Text
Public Class RemainingTimeEstimater

	Public Sub New()
		MyBase.New()
	End Sub


	''' <summary>
	''' Set at construction; Start() resets it.
	''' </summary>
	Private myStartTime As Date = Now

	''' <summary>
	''' -1 forces a calculation on the next call regardless of the 5-second throttle.
	''' </summary>
	Private lastReturnedTicks As Long = -1L
	' which is flag for initial calculation call

	Private lastReturnTime As DateTime = Nothing

#Disable Warning CA1024 ' Use properties where appropriate
	''' <summary>
	''' Resets the time mark of the begin of the progress process by assigning the
	''' current time to the internal time mark for start time, and lastReturnedTicks 
	''' by -1.
	''' </summary>
	''' <remarks>
	''' Use Start() in order to change the time mark of the start time after initialization
	''' of an instance of this type.
	''' </remarks>
	Public Sub Start()
		' Reset time mark of start time the current time.
		Me.myStartTime = Now
		Me.lastReturnedTicks = -1L
		' which is flag for initial calculation call
	End Sub
#Enable Warning CA1024 ' Use properties where appropriate


	''' <summary>
	''' Estimates the remaining time on basis of the current time and the time mark of the begin 
	''' of the progress process, a value representing the ratio between progress at considered time 
	''' between begin and completion of the process.
	''' </summary>
	''' <param name="completionRatio">
	''' References the ratio between progress at current time and progress when completed.
	''' Valid values are within the range 0 and 1. Values less than 0 or equal to 0 indicate that 
	''' time ratio is not yet known, Values greater than 1 indicate that the process is finished, and
	''' so the remaining time is 0 (zero).
	''' </param>
	''' <returns>
	''' Estimated remaining time
	''' </returns>
	''' <remarks>
	''' RemainingTime will be calculated on basis of linear extrapolation at most once every 5 seconds;
	''' in between, the last calculated value is returned. Estimated remaining times of less than 1 hour 
	''' will be rounded to multiples of 5 seconds, values less than 1 day to minutes, and greater values 
	''' to hours. A value rounded to zero is replaced by one rounding step.
	''' </remarks> 
	Default Public ReadOnly Property RemainingTime(ByVal completionRatio As Single) As TimeSpan
		Get
			' Assure that at least 5 seconds will elapse till a new calculation
			' will be done. Note: A TimeSpan value of 50000000 ticks represents 5 seconds.
			Dim currentTime As DateTime = Now
			' Recalculates only on the first call after construction or Start(), or once 5
			' seconds (50,000,000 ticks of 100 ns) have passed. In between, the cached value
			' is returned even if completionRatio changed.
			If Me.lastReturnedTicks < 0 OrElse _
		  currentTime.Subtract(lastReturnTime).Ticks >= 50000000 Then

				Me.lastReturnTime = currentTime
				Dim elapsed As TimeSpan = currentTime.Subtract(myStartTime)

				' No estimate is given during the first 5 seconds after the start, or when the
				' clock reads earlier than the start. TimeSpan.MaxValue ticks mean "unknown".
				If elapsed.Ticks <= 0 Or _
			  currentTime.Subtract(myStartTime).Ticks < 50000000 Then
					'' Calculation initialization value
					lastReturnedTicks = TimeSpan.MaxValue.Ticks
				ElseIf completionRatio < 0 Then
					'' Impossible
					lastReturnedTicks = TimeSpan.MaxValue.Ticks
				ElseIf completionRatio > 1.0F Then
					'' Shouldn't happen but assume complete
					lastReturnedTicks = 0L
				ElseIf completionRatio = 0 Then
					lastReturnedTicks = TimeSpan.MaxValue.Ticks
				ElseIf completionRatio = 1.0F Then
					'' Complete
					lastReturnedTicks = 0L
				Else
					' Linear extrapolation: remaining = elapsed × (1 / ratio − 1). Example: 2
					' minutes elapsed at 0.25 gives 2 × 3 = 6 minutes.
					Dim remainingTicks As Long = _
					CLng((elapsed.Ticks * (1 / completionRatio - 1)))

					Dim scale As Long
					If remainingTicks >= TimeSpan.TicksPerDay Then
						scale = TimeSpan.TicksPerHour
					Else
						If remainingTicks >= TimeSpan.TicksPerHour Then
							scale = TimeSpan.TicksPerMinute
						Else
							scale = TimeSpan.TicksPerSecond * 5L
						End If
					End If
					' Rounds to the nearest step: 5 seconds below 1 hour, 1 minute below 1
					' day, otherwise 1 hour. Example: 62 s gives 60 s, and 63 s gives 65 s.
					remainingTicks = ((remainingTicks _
					  + scale \ 2) \ scale) * scale
					' An estimate under half a step would round to 0 and read as finished, so
					' one step is shown instead. Example: 2 s gives 5 s.
					If remainingTicks = 0L Then
						remainingTicks = scale
					End If
					lastReturnedTicks = remainingTicks
				End If

			End If
			Return TimeSpan.FromTicks(lastReturnedTicks)
		End Get
	End Property

	Public ReadOnly Property RemainingTimeText(ByVal completionRatio As Single) As String
		Get
			Dim remaining As TimeSpan = _
			Me.RemainingTime(completionRatio)

			' Bail early if no estimate is available
			If remaining.Equals(TimeSpan.MaxValue) Then
				Return String.Empty
			End If

			Dim timeElems() As Integer = {remaining.Days, remaining.Hours, _
			  remaining.Minutes, remaining.Seconds}

			' Indexes match timeElems: days, hours, minutes, seconds.
			Dim timeElemStrSingle() As String = {"Tag", "Stunde", "Minute", "Sekunde"}

			Dim timeElemStrMulti() As String = {"Tage", "Stunden", "Minuten", "Sekunden"}

			Dim sb As New StringBuilder
			' Shows only the largest nonzero unit and the next unit if that one is nonzero.
			' Example: 1 day 3 h 20 min gives "1 Tag 3 Stunden", and 2 h 0 min 30 s gives "2
			' Stunden". A zero span gives "".
			For i As Integer = 0 To timeElems.Length - 1
				If timeElems(i) > 0 Then
					sb.Append(timeElems(i).ToString())
					sb.Append(" "c)
					If timeElems(i) = 1 Then
						sb.Append(timeElemStrSingle(i))
					Else
						sb.Append(timeElemStrMulti(i))
					End If
					' i < 3 keeps i + 1 inside the four elements.
					If i < 3 AndAlso timeElems(i + 1) > 0 Then
						sb.Append(" "c)
						sb.Append(timeElems(i + 1).ToString())
						sb.Append(" "c)
						If timeElems(i + 1) = 1 Then
							sb.Append(timeElemStrSingle(i + 1))
						Else
							sb.Append(timeElemStrMulti(i + 1))
						End If
					End If
					Exit For
				End If
			Next
			Return sb.ToString
		End Get
	End Property

	Public ReadOnly Property ElapsedTime() As TimeSpan
		Get
			Return Now.Subtract(myStartTime)
		End Get
	End Property

	Public ReadOnly Property ElapsedTimeText() As String
		Get
			Dim sb As New StringBuilder
			Dim elapsed As TimeSpan = ElapsedTime
			' Formats as "d.hh:mm:ss", "h:mm:ss" or "m:ss". Example: 65 s gives "1:05".
			If elapsed.Days > 0 Then
				sb.Append(elapsed.Days.ToString(CultureInfo.CurrentCulture))
				sb.Append("."c)
				sb.Append(elapsed.Hours.ToString("00", CultureInfo.CurrentCulture))
				sb.Append(":"c)
			ElseIf elapsed.Hours > 0 Then
				sb.Append(elapsed.Hours.ToString(CultureInfo.CurrentCulture))
				sb.Append(":"c)
			End If
			If sb.Length > 0 Then
				sb.Append(elapsed.Minutes.ToString("00", CultureInfo.CurrentCulture))
			Else
				sb.Append(elapsed.Minutes.ToString(CultureInfo.CurrentCulture))
			End If
			sb.Append(":"c)
			sb.Append(elapsed.Seconds.ToString("00", CultureInfo.CurrentCulture))
			Return sb.ToString
		End Get
	End Property


	''' <summary>
	''' Estimates the time when the progress of a process will have been completed 
	''' on basis of a value representing the ratio between progress at considered time and progress 
	''' when completed.
	''' </summary>
	''' <param name="completionRatio">
	''' References the ratio between progress at current time and progress when completed.
	''' Valid values are within the range 0 and 1. Values less than 0 or equal to 0 indicate that 
	''' time ratio is not yet known, Values greater than 1 indicate that the process is finished.
	''' </param>
	''' <value>
	''' The time of the last calculation of the remaining time plus the estimated remaining time,
	''' or Date.MaxValue in case no estimate is available.
	''' </value>
	''' <remarks>
	''' To receive the remaining time of a process completion, you can use the RemainingTime property.
	''' </remarks>
	Public ReadOnly Property FinishTime(ByVal completionRatio As Single) As DateTime
		Get
			' lastReturnTime stays Nothing (Date.MinValue) until RemainingTime has computed
			' once, so RemainingTime is asked first: its first call always computes.
			Dim remaining As TimeSpan = Me.RemainingTime(completionRatio)
			If Me.lastReturnTime = Nothing Then
				Return Date.MaxValue
			End If
			' An unknown remaining time of TimeSpan.MaxValue would make Add throw, so the
			' result is capped at Date.MaxValue.
			If Date.MaxValue - Me.lastReturnTime < remaining Then
				Return Date.MaxValue
			Else
				' The base is the time of the last recalculation, not now, so the finish time
				' stays stable between throttled calls.
				Return Me.lastReturnTime.Add(remaining)
			End If
		End Get
	End Property

	''' <summary>
	''' Returns a text which shows the time when succeeding the current process (if at least 1 minute away), 
	''' on basis of the current time and the time mark of the begin of the progress process, and a value 
	''' representing the ratio between progress at considered time between begin and completion of the process.
	''' </summary>
	''' <param name="completionRatio">
	''' References the ratio between progress at current time and progress when completed.
	''' Valid values are within the range 0 and 1. Values less than 0 or equal to 0 indicate that 
	''' time ratio is not yet known, Values greater than 1 indicate that the process is finished, and
	''' so the remaining time is 0 (zero).
	''' </param>
	''' <returns>
	''' Estimated finish time as text
	''' </returns>
	''' <remarks>
	''' In case the estimated remaining time is less than 1 minute or unknown, an empty string will be 
	''' returned. The finish time is rounded up to the beginning of the next minute. If the 
	''' estimated time of process completion is today, the returned string contains only the time. 
	''' Else the short date and the short time will be returned. 
	''' </remarks> 
	Public ReadOnly Property FinishTimeText(ByVal completionRatio As Single) As String
		Get
			Dim currentTime As DateTime = Now
			Dim finish As DateTime = Me.FinishTime(completionRatio)
			' Rounds up to the next full minute. Example: 14:32:10 gives 14:33.
			If finish = Date.MaxValue Then
				Return String.Empty
			ElseIf finish.Second > 0 Then
				' Assure that the value returned for FinishTime is at 
				' the beginning of a minute.
				finish = finish.AddSeconds(60 - finish.Second)
			End If
			' No indication of the finish time, if less than 1 minute remains.
			Dim elapsed As TimeSpan = Me.RemainingTime(completionRatio)
			' 600,000,000 ticks are 60 seconds.
			If elapsed.Ticks < 600000000L Then
				Return String.Empty
			End If
			' "g" is the culture's short date plus short time. For today only "H:mm" is shown.
			If finish.Date <> currentTime.Date Then
				Return finish.ToString("g", CultureInfo.CurrentCulture)
			Else
				Return finish.ToString("H:mm", CultureInfo.CurrentCulture)
			End If
		End Get
	End Property
#Enable Warning CA1043 ' Use Integral Or String Argument For Indexers

	''' <summary>
	''' Estimates the ratio between progress at considered time and when completed from both
	''' the number of items that has been processed and the overall number of items to be processed.
	''' </summary>
	''' <param name="finishedItems">
	''' The number of items that has been processed.
	''' </param>
	''' <param name="totalItems">
	''' The overall number of items to be processed.
	''' </param>
	''' <returns>
	''' References the ratio between progress at current time and progress when completed.
	''' Valid values are within the range 0 and 1. Values less than 0 or equal to 0 indicate that 
	''' time ratio is not yet known, Values greater than 1 indicate that the process is finished, and
	''' so the remaining time is 0 (zero).
	''' </returns>
	Public Shared Function GetCompletionRatio(ByVal finishedItems As Integer, _
		ByVal totalItems As Integer) As Single
		' Nothing done or a non-positive total gives 0, which means "unknown". Example: 30 of
		' 120 gives 0.25.
		If finishedItems < 1 OrElse totalItems < 1 Then Return 0.0F
		' Counts at or above the total clamp to 1, which means finished.
		If finishedItems >= totalItems Then Return 1.0F
		Return CSng(finishedItems) / CSng(totalItems)
	End Function
	''' <summary>
	''' Estimates the ratio between progress at considered time and when completed from both
	''' the number of items that has been processed and the overall number of items to be processed.
	''' </summary>
	''' <param name="finishedItems">
	''' The number of items that has been processed.
	''' </param>
	''' <param name="totalItems">
	''' The overall number of items to be processed.
	''' </param>
	''' <returns>
	''' References the ratio between progress at current time and progress when completed.
	''' Valid values are within the range 0 and 1. Values less than 0 or equal to 0 indicate that 
	''' time ratio is not yet known, Values greater than 1 indicate that the process is finished, and
	''' so the remaining time is 0 (zero).
	''' </returns>
	Public Shared Function GetCompletionRatio(ByVal finishedItems As Long, _
		ByVal totalItems As Long) As Single
		If finishedItems < 1 OrElse totalItems < 1 Then Return 0.0F
		If finishedItems >= totalItems Then Return 1.0F
		Return CSng(finishedItems) / CSng(totalItems)
	End Function

	''' <summary>
	''' Builds a text including, as requested, the elapsed time, the estimated remaining time, 
	''' and the estimated finish time.
	''' </summary>
	''' <param name="completionRatio">The ratio between progress at current time and progress when 
	''' completed.</param>
	''' <param name="showElapsedTime">Defines if the text to be returned will also include the value 
	''' returned by the objects' ElapsedTimeText property.</param>
	''' <param name="showRemainingTime">Defines if the text to be returned will also include the 
	''' estimated remaining time.</param>
	''' <param name="showFinishTime">Defines if the text to be returned will also include the 
	''' estimated finish time.</param>
	''' <returns>
	''' The complete text containing the requested parts that are available.
	''' </returns>
	Public Function GetCompleteText(ByVal completionRatio As Single, _
	  ByVal showElapsedTime As Boolean, _
	  ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean) As String
		' The remaining text is built before the finish text. On a first call this computes an
		' estimate and sets lastReturnTime, which FinishTime needs. If showRemainingTime is
		' False, FinishTime computes the estimate itself.
		Dim elapsedText As String
		If showElapsedTime Then
			elapsedText = Me.ElapsedTimeText
		Else
			elapsedText = String.Empty
		End If
		Dim remainingText As String
		If showRemainingTime Then
			remainingText = Me.RemainingTimeText(completionRatio)
		Else
			remainingText = String.Empty
		End If
		Dim finishText As String
		If showFinishTime Then
			finishText = Me.FinishTimeText(completionRatio)
		Else
			finishText = String.Empty
		End If

		Dim builder As New StringBuilder
		' Add elapsed time, if showElapsedTime
		If elapsedText.Length > 0 Then
			builder.Append("Bisherige Laufzeit: ")
			builder.Append(elapsedText)
		End If
		' Add remaining time, if available
		If remainingText.Length > 0 Then
			' Example output: "Bisherige Laufzeit: 2:05, geschätzte Restlaufzeit: 6 Minuten
			' (fertig bis 14:40)".
			If builder.Length > 0 Then
				builder.Append(", geschätzte Restlaufzeit: ")
			Else
				builder.Append("Geschätzte Restlaufzeit: ")
			End If
			builder.Append(remainingText)
		End If

		' Add estimated finish time
		If finishText.Length > 0 Then
			If builder.Length > 0 Then
				builder.Append(" (fertig bis ")
				builder.Append(finishText)
				builder.Append(")"c)
			Else
				builder.Append("Fertig bis: ")
				builder.Append(finishText)
			End If
		End If
		Return builder.ToString
	End Function

	Public Function GetCompleteText(ByVal finishedItems As Integer, _
	  ByVal totalItems As Integer, ByVal showElapsedTime As Boolean, _
	  ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean) As String
		Return Me.GetCompleteText(GetCompletionRatio(finishedItems, totalItems), _
		  showElapsedTime, showRemainingTime, showFinishTime)
	End Function

	Public Function GetCompleteText(ByVal finishedItems As Long, _
		ByVal totalItems As Long, ByVal showElapsedTime As Boolean, _
		ByVal showRemainingTime As Boolean, ByVal showFinishTime As Boolean) As String
		Return Me.GetCompleteText(GetCompletionRatio(finishedItems, totalItems), _
		  showElapsedTime, showRemainingTime, showFinishTime)
	End Function


End Class
