Namespace Xen.Backup



    ''' <summary>
    ''' Berechnung cNextBackupDate 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class cNextBackupDate
        ''' <summary>
        ''' Result of the last Calculate; callers read it through GetNextBackupDate or
        ''' GetPrevBackupDate.
        ''' </summary>
        Private m_NextBackupDate As DateTime
        Private m_Pattern As String
        ''' <summary>
        ''' Pattern split on "|": index 0 is the day interval (Daily), day of month (Monthly) or
        ''' week count (Weekly); index 1 is the weekday bit mask for Weekly.
        ''' </summary>
        Private m_PatternArr() As String
        Private m_Startdatum As DateTime
        ''' <summary>
        ''' DateTime's default value (New Date) means no backup has run yet; the Daily, Monthly and
        ''' Weekly branches test against it.
        ''' </summary>
        Private m_LastBackupDate As DateTime
        Private m_Scheduletype As SchedulerItem.eSchedulerType
        Private m_WeeklyBits As SchedulerItem.eWeeklyBits

        ''' <summary>
        ''' Set by every Calculate; since the constructor already calculates, GetNextBackupDate
        ''' returns the value computed then, measured against Now at that moment.
        ''' </summary>
        Private bWasCalculated As Boolean = False

        Public Sub New(ByVal StartDatum As DateTime, ByVal LastBackupDate As DateTime, ByVal Pattern As String, ByVal ScheduleType As SchedulerItem.eSchedulerType)

            'Pattern auftrennen um Berechnungsgrundlage zu haben
            Dim ar() As String = Pattern.Split(New Char() {"|"c}) 'Seperator

            'PatternArr erstellen
            ReDim m_PatternArr(ar.Length)

            ' Bits are stored only when the pattern has at least three parts; Calculate reads
            ' index 1 itself instead.
            If ar.Length > 2 Then
                m_WeeklyBits = CInt(ar(1))
            End If

            m_PatternArr = ar
            m_Startdatum = StartDatum
            m_LastBackupDate = LastBackupDate
            m_Scheduletype = ScheduleType


            'Berechnung durchführen
            Calculate(False)
        End Sub

        ''' <summary>
        ''' Returns the cached result; it is not refreshed as time passes, so a long-lived instance
        ''' keeps the date computed at construction or at the last GetPrevBackupDate.
        ''' </summary>
        Public Function GetNextBackupDate() As DateTime
            If bWasCalculated = False Then
                'Berechnung noch nicht durchgeführt
                Calculate()
            End If
            Return m_NextBackupDate
        End Function

        Public Function GetPrevBackupDate() As DateTime
            'Rückwärtsberechnung durchführen, danach Vorwärtsberechnung wiederherstellen
            Dim prevDate As DateTime
            ' Calculate overwrites m_NextBackupDate, so the backward result is saved before the
            ' forward pass restores the field.
            Calculate(True)
            prevDate = m_NextBackupDate
            Calculate(False)
            Return prevDate
        End Function


        ''' <summary>
        ''' Every branch except Once compares with Now, so the result depends on when this runs;
        ''' Backwards is honoured by Daily, Monthly and Weekly and ignored by Once.
        ''' </summary>
        Private Sub Calculate(Optional ByVal Backwards As Boolean = False)
            Select Case m_Scheduletype
                Case SchedulerItem.eSchedulerType.Once
                    m_NextBackupDate = m_Startdatum
                Case SchedulerItem.eSchedulerType.Daily

                    ' Interval in days; only its absolute value is used below, with 0 treated as
                    ' 1, so the sign set for Backwards has no effect on the stepping.
                    Dim days As Integer = CInt(m_PatternArr(0))   '0: Days
                    If Backwards Then days = days * -1

                    ' Without a recorded backup the start date is the answer; with one, a start
                    ' date still later than that backup also wins, so a moved-forward start is
                    ' honoured.
                    If m_LastBackupDate > New Date Then
                        'Prüfung auf Startdatum
                        If m_Startdatum > m_LastBackupDate Then
                            'Next Backupstart nach Startdatum am Tagschedule
                            m_NextBackupDate = m_Startdatum
                            Exit Select
                        End If

                        'StartDatum ohne Uhrzeit
                        m_NextBackupDate = DateSerial(m_LastBackupDate.Year, m_LastBackupDate.Month, m_LastBackupDate.Day)
                        'Wenn NextBackupDate kleiner als Startdatum oder kleiner als Nowdatum erhöhen
                        Do Until (m_NextBackupDate >= m_Startdatum) And (m_NextBackupDate >= Now)
                            ' Candidates are the last backup's day plus whole intervals, at the
                            ' start date's hour and minute; e.g. last backup on day D at 22:10,
                            ' interval 2, start time 03:00, now D+3 12:00: D+2 03:00 is past, so
                            ' D+4 03:00 is returned.
                            m_NextBackupDate = DateValue(CStr(m_NextBackupDate)).AddDays(Math.Max(1, Math.Abs(days)))
                            m_NextBackupDate = m_NextBackupDate.AddHours(m_Startdatum.Hour)
                            m_NextBackupDate = m_NextBackupDate.AddMinutes(m_Startdatum.Minute)
                        Loop
                        ' After the loop the result is the first slot from now on; stepping back
                        ' one interval gives the slot before it, D+2 03:00 in the example above.
                        If Backwards Then m_NextBackupDate = m_NextBackupDate.AddDays(-Math.Max(1, Math.Abs(days)))
                    Else
                        m_NextBackupDate = m_Startdatum
                    End If
                Case SchedulerItem.eSchedulerType.Monthly
                    Dim counter As Integer

                    ' Day of month to run; values past the month's end are clamped to its last
                    ' day, e.g. 31 becomes 30 in a 30-day month.
                    Dim DayOfMonthtoRun As Integer = CInt(m_PatternArr(0)) '0: Day of Month to Run

                    ' As in Daily: no recorded backup, or a start date after it, returns the start
                    ' date; otherwise only today and Now drive the result.
                    If m_LastBackupDate > New Date Then
                        If m_Startdatum > m_LastBackupDate Then
                            'Next Backupstart nach Startdatum am Tagschedule
                            m_NextBackupDate = m_Startdatum
                            Exit Select
                        End If
                        'Ermittlung des m_NextBackupDate anhand des Tagesdatum des letzten Backups und dem im Schedule geplanten
                        'nächsten Datum
                        Dim tmpdate As DateTime
                        'Startdatum setzten um später Prüfen zu können ob der Tag noch als Ziel möglich ist
                        tmpdate = m_LastBackupDate

                        'NextBackupDate auf das aktuelle Tagesdatum setzen
                        m_NextBackupDate = DateValue(Now)

                        ' Today at the start date's hour and minute; only its year and month are
                        ' used further on.
                        m_NextBackupDate = m_NextBackupDate.AddHours(m_Startdatum.Hour)
                        m_NextBackupDate = m_NextBackupDate.AddMinutes(m_Startdatum.Minute)

                        'Datum setzen
                        tmpdate = DateSerial(m_NextBackupDate.Year, m_NextBackupDate.Month, Math.Min(DayOfMonthtoRun, DateTime.DaysInMonth(m_NextBackupDate.Year, m_NextBackupDate.Month)))
                        ' With the start time added, this is this month's run day, used only to
                        ' decide whether that run is already past.
                        tmpdate = tmpdate.AddHours(m_Startdatum.Hour)
                        tmpdate = tmpdate.AddMinutes(m_Startdatum.Minute)

                        'Wenn aktuelles Tagesdatum < next Backup Datum
                        If tmpdate < Now Then
                            'nächsten Monat addieren 
                            counter = 1
                            If Backwards Then counter *= -1

                            ' AddMonths clamps the day itself, and the DateSerial below clamps
                            ' again for the run day; e.g. run day 15 at 03:00: on the 10th the
                            ' result is this month's 15th, on the 20th next month's 15th.
                            m_NextBackupDate = m_NextBackupDate.AddMonths(counter) 'Eins aufaddieren

                        End If
                        'Backupstarttag im ermittelten Monat setzen
                        m_NextBackupDate = DateSerial(m_NextBackupDate.Year, m_NextBackupDate.Month, Math.Min(DayOfMonthtoRun, DateTime.DaysInMonth(m_NextBackupDate.Year, m_NextBackupDate.Month)))

                        'Uhrzeit überschreiben
                        Dim tmp = New DateTime(m_NextBackupDate.Year, m_NextBackupDate.Month, m_NextBackupDate.Day, m_Startdatum.Hour, m_Startdatum.Minute, 0)
                        ' Seconds come out zero, since the time is rebuilt from hour and minute
                        ' alone.
                        m_NextBackupDate = tmp
                    Else
                        m_NextBackupDate = m_Startdatum
                    End If

                Case SchedulerItem.eSchedulerType.Weekly
                    ' Needs at least two pattern parts, or the index throws; Anzahl counts
                    ' selected weekdays to step over, not calendar weeks, as GetNextWeekDate
                    ' shows.
                    Dim WeeklyBits As SchedulerItem.eWeeklyBits = CInt(m_PatternArr(1)) 'Weeklybits
                    Dim Anzahl As Integer = CInt(m_PatternArr(0)) '0: Wochen
                    Dim Aggregat As Integer

                    ' With no backup yet, the first selected weekday after both the start date and
                    ' Now is taken, one hit per pass.
                    If m_LastBackupDate = New Date Then
                        'Noch kein Backup gelaufen
                        Aggregat = 1
                        If Backwards Then Aggregat *= -1

                        m_NextBackupDate = GetNextWeekDate(Aggregat, WeeklyBits, m_Startdatum)
                    Else
                        Aggregat = Anzahl
                        If Backwards Then Aggregat *= -1

                        'Backup bereits einmal gelaufen, Kalenderwochen beachten
                        m_NextBackupDate = GetNextWeekDate(Aggregat, WeeklyBits, m_Startdatum)
                        ' A candidate fewer than three hours after the last backup, or before it,
                        ' would repeat that run, so the search is redone with one more step in the
                        ' same direction.
                        Dim tmp As Integer = DateDiff("h", m_LastBackupDate, m_NextBackupDate)
                        If tmp < 3 Then
                            m_NextBackupDate = GetNextWeekDate(If(Backwards, Aggregat - 1, Aggregat + 1), WeeklyBits, m_Startdatum)
                        End If
                    End If

            End Select
            bWasCalculated = True
        End Sub
        ''' <summary>
        ''' Walks day by day from RelativDatum, forward for positive SkipCount and backward for
        ''' negative, keeping its time of day. Each inner pass stops on the next weekday whose bit
        ''' is set; max(1,|SkipCount|) such hits make one outer pass, and outer passes repeat until
        ''' the date is past Now in the walking direction. E.g. bits Monday and Thursday, start
        ''' Monday 03:00 in the past, SkipCount 1, now Wednesday 12:00: first hit Thursday 03:00,
        ''' later than Now, returned. An empty mask returns DateTime's default value.
        ''' </summary>
        Private Function GetNextWeekDate(ByVal SkipCount As Integer, ByVal WeeklyBits As SchedulerItem.eWeeklyBits, ByVal RelativDatum As DateTime) As DateTime

            Dim i As Integer = 0 'Anzahl gefundener Backuptage im Durchlauf
            Dim bFound As Boolean = True 'wochentage durchlaufen bei True

            Dim counter As Integer = 0
            If WeeklyBits <> 0 Then
                ' The test sits at the top, so counter > 0 forces at least one pass even when
                ' RelativDatum already lies beyond Now.
                Do Until (If(SkipCount < 0, RelativDatum.Ticks < Now.Ticks, RelativDatum.Ticks > Now.Ticks)) And (counter > 0)

                    Do While i < Math.Max(1, Math.Abs(SkipCount))

                        counter += 1
                        bFound = True

                        Do While bFound = True
                            If SkipCount < 0 Then
                                RelativDatum = RelativDatum.AddDays(-1)
                            Else
                                RelativDatum = RelativDatum.AddDays(+1)
                            End If
                            bFound = True

                            Select Case RelativDatum.DayOfWeek
                                Case DayOfWeek.Monday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Monday) = SchedulerItem.eWeeklyBits.Monday Then
                                        bFound = False
                                    End If
                                Case DayOfWeek.Tuesday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Tuesday) = SchedulerItem.eWeeklyBits.Tuesday Then
                                        bFound = False
                                    End If
                                Case DayOfWeek.Wednesday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Wednesday) = SchedulerItem.eWeeklyBits.Wednesday Then
                                        bFound = False
                                    End If

                                Case DayOfWeek.Thursday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Thursday) = SchedulerItem.eWeeklyBits.Thursday Then
                                        bFound = False
                                    End If
                                Case DayOfWeek.Friday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Friday) = SchedulerItem.eWeeklyBits.Friday Then
                                        bFound = False
                                    End If
                                Case DayOfWeek.Saturday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Saturday) = SchedulerItem.eWeeklyBits.Saturday Then
                                        bFound = False
                                    End If
                                Case DayOfWeek.Sunday
                                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Sunday) = SchedulerItem.eWeeklyBits.Sunday Then
                                        bFound = False
                                    End If
                            End Select
                        Loop
                        i += 1
                    Loop
                    ' Reset so the next outer pass again counts a full set of hits.
                    i = 0
                Loop
            Else
                RelativDatum = New DateTime
            End If
            Return RelativDatum
        End Function

        ''' <summary>
        ''' Tests one date's weekday against the mask with the same bit checks as GetNextWeekDate;
        ''' no return type is declared, so the Boolean comes back as Object.
        ''' </summary>
        Private Function CheckIfDayISBackupDay(ByVal Datum As DateTime, ByVal WeeklyBits As SchedulerItem.eWeeklyBits)
            Dim bResult As Boolean = False
            Select Case Datum.DayOfWeek
                Case DayOfWeek.Monday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Monday) = SchedulerItem.eWeeklyBits.Monday Then
                        bResult = True
                    End If
                Case DayOfWeek.Tuesday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Tuesday) = SchedulerItem.eWeeklyBits.Tuesday Then
                        bResult = True
                    End If
                Case DayOfWeek.Wednesday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Wednesday) = SchedulerItem.eWeeklyBits.Wednesday Then
                        bResult = True
                    End If

                Case DayOfWeek.Thursday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Thursday) = SchedulerItem.eWeeklyBits.Thursday Then
                        bResult = True
                    End If
                Case DayOfWeek.Friday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Friday) = SchedulerItem.eWeeklyBits.Friday Then
                        bResult = True
                    End If
                Case DayOfWeek.Saturday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Saturday) = SchedulerItem.eWeeklyBits.Saturday Then
                        bResult = True
                    End If
                Case DayOfWeek.Sunday
                    If (WeeklyBits And SchedulerItem.eWeeklyBits.Sunday) = SchedulerItem.eWeeklyBits.Sunday Then
                        bResult = True
                    End If
            End Select
            Return bResult
        End Function
        ''' <summary>
        ''' Maps the first set bit, checked Monday through Sunday, to 1..7; e.g. Tuesday+Friday
        ''' gives 2. With no bit set no Return runs and the Integer default 0 comes back.
        ''' </summary>
        Private Function GetStartTag(ByVal WeeklyBits As SchedulerItem.eWeeklyBits) As Integer
            Dim counter As Integer = 0
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Monday) = SchedulerItem.eWeeklyBits.Monday Then
                counter = 1 'Start on monday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Tuesday) = SchedulerItem.eWeeklyBits.Tuesday Then
                counter = 2 'Start on tuesday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Wednesday) = SchedulerItem.eWeeklyBits.Wednesday Then
                counter = 3 'Start on wednesday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Thursday) = SchedulerItem.eWeeklyBits.Thursday Then
                counter = 4 'Start on thursday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Friday) = SchedulerItem.eWeeklyBits.Friday Then
                counter = 5 'Start on friday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Saturday) = SchedulerItem.eWeeklyBits.Saturday Then
                counter = 6 'Start on saturday
                Return counter
            End If
            If (WeeklyBits And SchedulerItem.eWeeklyBits.Sunday) = SchedulerItem.eWeeklyBits.Sunday Then
                counter = 7 'Start on sunday
                Return counter
            End If
        End Function

    End Class

End Namespace
