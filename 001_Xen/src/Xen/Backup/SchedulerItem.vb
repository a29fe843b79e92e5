' Holds one backup plan and keeps it in step with the SQLite Scheduler and VirtualMachines tables.
' A plan is built from a machine, a host node or a pool node, or is loaded by ID through LoadTask.
' EditTask copies the fields into an fSchedule dialog and, on OK, copies the edits back, makes
' sure a VirtualMachines row exists, deletes the plan's jobs and calls SaveTask, which inserts or
' updates the row and then runs the scheduler. The recurrence is kept as a Pattern string whose
' meaning depends on SchedulerType, so the type must be set before the pattern is. Machine name
' resolution may run on a background thread that writes this item's fields directly.
Imports XENBackup

Namespace Xen.Backup
Public Class SchedulerItem

  Private m_StartDate As Date
  Private m_TaskID As Integer
  Private m_Displayname As String
  Private m_FileSavePath As String
  Private m_FileSavePathSub As String
  Private m_ServerID As Integer
  Private m_UUID As String
  ''' <summary>
  ''' A value of 0 means no VirtualMachines row is known yet. SetUUID and EditTask then create one
  ''' through SaveMachine when the UUID is not empty.
  ''' </summary>
  Private m_VirtualMachineID As Integer = 0
  Private m_VirtuellMachineName As String = String.Empty
  Private m_VersionCount As Integer = 0
  ''' <summary>
  ''' These two fields have no declared type, so they hold Object. LoadTask stores a Date, using New
  ''' Date(0) for a database null. EditTask may store Nothing in the next date, and SaveTask writes
  ''' Nothing as DBNull.
  ''' </summary>
  Private m_LastBackupDate
  Private m_NextBackupDate
  Private m_Enabled As Boolean
  ''' <summary>
  ''' XVA is the default; the node and pool constructors switch it to BACKUPTYPE_XVA_POOL.
  ''' </summary>
  Private _BackupType As XENBackup.eXenBackupType = eXenBackupType.BACKUPTYPE_XVA


  Property BackupType() As XENBackup.eXenBackupType
    Get
      Return _BackupType
    End Get
    Set(ByVal value As XENBackup.eXenBackupType)
      _BackupType = value
    End Set
  End Property

  Property TaskID() As Integer
    Get
      Return m_TaskID
    End Get
    Set(ByVal value As Integer)
      m_TaskID = value
      ' Any positive ID reloads the whole row and overwrites the fields, so DataTool must already
      ' be set. An ID of 0 marks an unsaved plan and makes SaveTask insert rather than update.
      If (value > 0) Then
        LoadTask()
      End If
    End Set
  End Property
  ReadOnly Property LastBackupDate()
    Get
      Return m_LastBackupDate
    End Get
  End Property

  ReadOnly Property NextBackupDate()
    Get
      Return m_NextBackupDate
    End Get
  End Property

  Private m_DataTool As DataTool
  Property DataTool() As DataTool
    Get
      Return m_DataTool
    End Get
    Set(ByVal value As DataTool)
      m_DataTool = value
    End Set
  End Property

  ReadOnly Property Displayname() As String
    Get
      Return m_Displayname
    End Get
  End Property

  ReadOnly Property UUID() As String
    Get
      Return m_UUID
    End Get
  End Property

  ''' <summary>
  ''' Looks up the row ID by UUID and ServerID and inserts a new VirtualMachines row when none is
  ''' found. An empty UUID only resets the ID to 0 and does not touch the database.
  ''' </summary>
  Sub SetUUID(ByVal UUID As String, ByVal VMDisplayName As String)
    m_UUID = UUID
    m_VirtuellMachineName = VMDisplayName

    If (UUID <> String.Empty) Then
      m_VirtualMachineID = GetVirtualMachineID()
      If (m_VirtualMachineID = 0) Then
        ' GetVirtualMachineID also returns 0 when its query throws, because the function value is
        ' never assigned on that path, so a failed lookup leads to an insert here as well.
        SaveMachine()
      End If
    Else
      m_VirtualMachineID = 0
    End If
  End Sub

  Property ServerID() As Integer
    Get
      Return m_ServerID
    End Get
    Friend Set(ByVal value As Integer)
      m_ServerID = value
    End Set
  End Property

  Private m_Compress As Boolean = False

  ReadOnly Property Compress() As Boolean
    Get
      Return m_Compress

    End Get
  End Property
  Private m_CompressLevel As Integer = 0
  ReadOnly Property CompressLevel() As Integer
    Get
      Return m_CompressLevel

    End Get
  End Property

  ReadOnly Property FileSavePath() As String
    Get
      Return m_FileSavePath

    End Get
  End Property


  ReadOnly Property FileSavePathSub() As String
    Get
      Return m_FileSavePathSub

    End Get
  End Property


  Property StartDate() As Date
    Get
      Return m_StartDate

    End Get
    Set(ByVal value As Date)
      m_StartDate = value
    End Set
  End Property
  ''' <summary>
  ''' Saved as 1 or 0 in the KeepSubFolder column. When SubFolderName is null in the database,
  ''' LoadTask falls back to "Current".
  ''' </summary>
  Property KeepSubFolder As Boolean = False
  Property KeepSubFolderName As String = "Current"


  ''' <summary>
  ''' The flags are combined by adding or ORing them. For example, Monday, Wednesday and Friday give
  ''' 1 + 4 + 16 = 21, and that number becomes the second field of a weekly pattern.
  ''' </summary>
  Enum eWeeklyBits
    Monday = 1
    Tuesday = 2
    Wednesday = 4
    Thursday = 8
    Friday = 16
    Saturday = 32
    Sunday = 64
  End Enum

  ''' <summary>
  ''' The alias names share values with the Scheduler* members, so a Select Case on SchedulerOnce
  ''' also matches a value set as Once.
  ''' </summary>
  Enum eSchedulerType
    SchedulerOnce = 0
    SchedulerDaily = 1
    SchedulerWeekly = 2
    SchedulerMonthly = 3
    ' Names the callers use for the same values.
    Once = SchedulerOnce
    Daily = SchedulerDaily
    Weekly = SchedulerWeekly
    Monthly = SchedulerMonthly
    Einmalig = SchedulerOnce
    Täglich = SchedulerDaily
    Wöchentlich = SchedulerWeekly
    Monatlich = SchedulerMonthly
  End Enum

  Private m_SchedulerType As eSchedulerType
  Property SchedulerType() As eSchedulerType
    Get
      Return m_SchedulerType

    End Get
    Set(ByVal value As eSchedulerType)
      m_SchedulerType = value
    End Set
  End Property

  Private m_DailyValue As Integer = 1
  Private m_WeeklyValue As Integer = 1
  Private m_WeeklyBit As eWeeklyBits = 0
  Private m_MonthlyValue As Integer = 1
  Property Pattern() As String
    Get
      ' Daily and monthly patterns are "interval|" and weekly patterns are "interval|bits". For
      ' example, every 2 weeks on Monday and Friday gives "2|17". A once-only plan gives an empty
      ' string.
      Pattern = String.Empty
      Select Case SchedulerType
        Case eSchedulerType.SchedulerOnce
          Pattern = String.Empty
        Case eSchedulerType.SchedulerDaily
          Pattern = m_DailyValue & "|"
        Case eSchedulerType.SchedulerWeekly
          Pattern = m_WeeklyValue & "|" & m_WeeklyBit
        Case eSchedulerType.SchedulerMonthly
          Pattern = m_MonthlyValue & "|"
      End Select
      Return Pattern
    End Get
    Set(ByVal value As String)
      ' The string is parsed according to the current SchedulerType. "3|" splits into {"3", ""},
      ' and only the first part is used. A weekly pattern without a "|" has no second part, so
      ' Arr(1) throws.
      Dim Arr() As String = value.Split(CChar("|"))
      Select Case SchedulerType
        Case eSchedulerType.SchedulerOnce

        Case eSchedulerType.SchedulerDaily
          m_DailyValue = CInt(Arr(0))
        Case eSchedulerType.SchedulerWeekly
          m_WeeklyValue = CInt(Arr(0))
          m_WeeklyBit = CType(CInt(Arr(1)), eWeeklyBits)
        Case eSchedulerType.SchedulerMonthly
          m_MonthlyValue = CInt(Arr(0))
      End Select

    End Set
  End Property


  Private Function CalculateNext() As Date
    Dim NextDate As Date = Now
    ' The start date, last backup date, pattern and type go to cNextBackupDate. CDate turns a
    ' Nothing last date into the default Date.
    Dim cal As New cNextBackupDate(m_StartDate, CDate(m_LastBackupDate), Pattern, m_SchedulerType)
    NextDate = cal.GetNextBackupDate()
    Return NextDate
  End Function

  Sub New(ByVal machine As XENMachine, ByVal DataTool As DataTool)
    m_DataTool = DataTool
    ' A task ID of 0 marks a new plan. The subfolder name comes from the machine.
    m_TaskID = 0
    m_ServerID = machine.Server.ID
    m_UUID = machine.UUID
    m_VirtuellMachineName = machine.DisplayName
    m_FileSavePathSub = machine.GetFolderName
    m_Enabled = True
  End Sub

  Sub New(Node As XENBrowser.XenServerNode, ByVal DataTool As DataTool)
    m_DataTool = DataTool
    m_TaskID = 0
    m_ServerID = Node.Server.ID
    ' A host node has no UUID to store. The name and folder come from the host's name_label, and
    ' the folder name is passed through MakeValidFolderName.
    m_UUID = String.Empty
    m_VirtuellMachineName = "Pool: " & Node.Host.name_label
    Me.BackupType = eXenBackupType.BACKUPTYPE_XVA_POOL
    m_FileSavePathSub = DisplayTool.MakeValidFolderName(Node.Host.name_label)
    m_Enabled = True
  End Sub

  Sub New(Pool As XENBrowser.XenPoolNode, ByVal DataTool As DataTool)
    m_DataTool = DataTool
    m_TaskID = 0
    m_ServerID = Pool.ServerNode.Server.ID
    ' The pool's UUID is stored here, but EditTask clears it again when the dialog returns a pool
    ' backup type.
    m_UUID = Pool.Pool.uuid
    m_VirtuellMachineName = "Pool: " & Pool.Pool.name_label
    Me.BackupType = eXenBackupType.BACKUPTYPE_XVA_POOL
    m_FileSavePathSub = DisplayTool.MakeValidFolderName(Pool.Pool.name_label)
    m_Enabled = True
  End Sub

  Sub New(ID As Integer, ByVal DataTool As DataTool)
    ' DataTool is set before TaskID because the TaskID setter calls LoadTask, which needs the
    ' connection.
    m_DataTool = DataTool
    TaskID = ID
  End Sub

  Function EditTask() As DialogResult
    ' The result is OK only when the dialog returns OK and SaveTask succeeds. A license refusal or
    ' a failed save returns Abort.
    Dim ret As DialogResult = DialogResult.Abort
    Dim f As New fSchedule(Me)
    Dim anzahlVMS As Integer = 0
    Try
      Cursor.Current = Cursors.WaitCursor
      If (m_TaskID > 0) Then
        f.TxtBackupFilePath.Text = m_FileSavePath
        f.TxtDisplayname.Text = m_Displayname
        f.txtSubFolderName.Text = m_FileSavePathSub
        f.DateTimeInput2.Value = m_StartDate
        ' DateTimeInput1 gets only the date and DateTimeInput2 the full value. After OK, StartDate
        ' is rebuilt from the date plus the time's hour, minute and second.
        f.DateTimeInput1.Value = DateValue(CStr(m_StartDate))
        ' New Date(0) is what LoadTask stores for a null date, so such a plan shows an empty next
        ' date.
        f.TaskNextBackupDate.ValueObject = If(m_NextBackupDate > New Date(0), m_NextBackupDate, Nothing)
        f.ScheduleType = m_SchedulerType
        f.iVersionCount.Value = m_VersionCount
        If (m_VersionCount > 0) Then
          f.ChkVersionCount.Checked = True
        Else
          f.ChkVersionCount.Checked = False
        End If

        f.BackupType = Me._BackupType
        f.chkCompress.Checked = m_Compress
        f.cmbCompress.SelectedIndex = m_CompressLevel
        f.m_LastBackupDate = DataTool.CheckNull(m_LastBackupDate, New Date(0))
        f.chkCurrentSubFolder.Checked = KeepSubFolder
        f.txtCurrentSubFolder.Text = KeepSubFolderName
        f.CheckBoxX1.Checked = m_Enabled
      Else
        ' For a new plan, a VM backup looks up its existing row ID. Any other type drops the UUID
        ' and ID.
        Select Case BackupType
          Case eXenBackupType.BACKUPTYPE_XVA, eXenBackupType.BACKUPTYPE_XVM
            m_VirtualMachineID = GetVirtualMachineID()
          Case Else
            m_VirtualMachineID = 0
            m_UUID = String.Empty
        End Select


        Dim BasePath As String = CStr(MainApp.XenDataTool.GlobalSettingGet("GlobalBasePath", String.Empty))
        ' An empty global base path falls back to the last path used for a backup.
        If (BasePath = String.Empty) Then
          f.TxtBackupFilePath.Text = XENBackupSettings.LastBackupPath
        Else
          f.TxtBackupFilePath.Text = BasePath
        End If
        f.txtSubFolderName.Text = m_FileSavePathSub
        f.TxtDisplayname.Text = m_VirtuellMachineName
        f.DateTimeInput1.Value = Today
        f.chkCurrentSubFolder.Checked = True
        f.txtCurrentSubFolder.Text = KeepSubFolderName

        ' Only new plans without a VirtualMachines row are checked, and only the VersionLimited
        ' license counts VMs. For example, a limit of 5 with 5 VMs already counted aborts before
        ' the dialog opens. The other listed license types have empty cases and skip the check.
        If (m_VirtualMachineID = 0) Then
          Select Case MainApp.XenLicense.LizenzType
            Case cLicense.enVersionType.VersionCompleteTrial
            Case cLicense.enVersionType.VersionFree
            Case cLicense.enVersionType.VersionFreeExpired
            Case cLicense.enVersionType.VersionLimited
              anzahlVMS = DataTool.GetAnzahlVMs(Nothing)
              If (anzahlVMS >= MainApp.XenLicense.AnzahlVMS) Then
                MessageBox.Show("Es sind nicht genügend Lizenzen für die Erstellung eines neuen Sicherungsplans vohanden", "Nicht genügend Lizenzen", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ret = Windows.Forms.DialogResult.Abort
                Return ret
              End If
          End Select
        End If
      End If

      ' The stored pattern goes to the control that matches the type. A new plan still has type 0,
      ' which is SchedulerOnce, so no control is filled.
      Select Case Me.SchedulerType
        Case eSchedulerType.SchedulerOnce

        Case eSchedulerType.SchedulerDaily
          f.Scheduler_Taeglich1.SchedulePattern = Me.Pattern
        Case eSchedulerType.SchedulerMonthly
          f.Scheduler_Monat1.SchedulePattern = Me.Pattern
        Case eSchedulerType.SchedulerWeekly
          f.Scheduler_Woche1.SchedulePattern = Me.Pattern
      End Select

      f.CheckBoxX1.Checked = m_Enabled
      ret = f.ShowDialog
      If (ret = Windows.Forms.DialogResult.OK) Then
        Me._BackupType = f.BackupType
        Select Case Me._BackupType
          Case eXenBackupType.BACKUPTYPE_XVA, eXenBackupType.BACKUPTYPE_XVM
            ' Name resolution runs here on the calling thread, so the name and machine ID are known
            ' before the plan is saved.
            If (m_VirtuellMachineName = String.Empty) Then
              If (m_UUID <> String.Empty) Then
                BGTryResolveMachine(New Object() {Me.ServerID, Me.m_UUID})
              End If
            Else
              ' When a name is already known, it is replaced only if the machine combo has a
              ' selection.
              If (f.cboMaschine.SelectedItem IsNot Nothing) Then
                m_VirtuellMachineName = f.cboMaschine.Text
              End If
            End If
          Case eXenBackupType.BACKUPTYPE_XVA_POOL

            ' Pool backups are stored without a UUID or VM row ID.
            m_VirtualMachineID = 0
            m_UUID = String.Empty
        End Select




        m_Displayname = f.TxtDisplayname.Text
        m_FileSavePath = f.TxtBackupFilePath.Text
        m_FileSavePathSub = f.txtSubFolderName.Text
        ' The date control is taken as the day, and the time control's hour, minute and second are
        ' added to it. For example, a time of 22:30:15 adds 22 h, 30 min and 15 s; milliseconds
        ' are dropped.
        m_StartDate = f.DateTimeInput1.Value
        m_StartDate = m_StartDate.AddHours(f.DateTimeInput2.Value.Hour)
        m_StartDate = m_StartDate.AddMinutes(f.DateTimeInput2.Value.Minute)
        m_StartDate = m_StartDate.AddSeconds(f.DateTimeInput2.Value.Second)
        ' The type is assigned before Pattern below, because the Pattern setter parses by the
        ' current SchedulerType.
        m_SchedulerType = f.ScheduleType

        m_VersionCount = f.iVersionCount.Value

        m_Enabled = f.CheckBoxX1.Checked
        m_Compress = f.chkCompress.Checked
        m_CompressLevel = f.cmbCompress.SelectedIndex
        If (f.TaskNextBackupDate.ValueObject Is Nothing) Then
          ' Nothing here is written as DBNull by SaveTask.
          m_NextBackupDate = Nothing
        Else
          m_NextBackupDate = f.TaskNextBackupDate.Value
        End If
        ' These lines write the backing fields of the auto-properties KeepSubFolder and
        ' KeepSubFolderName.
        Me._KeepSubFolder = f.chkCurrentSubFolder.Checked
        Me._KeepSubFolderName = f.txtCurrentSubFolder.Text

        Select Case f.ScheduleType
          Case eSchedulerType.SchedulerOnce
            Me.Pattern = String.Empty
          Case eSchedulerType.SchedulerDaily
            Me.Pattern = f.Scheduler_Taeglich1.SchedulePattern
          Case eSchedulerType.SchedulerWeekly
            Me.Pattern = f.Scheduler_Woche1.SchedulePattern
          Case eSchedulerType.SchedulerMonthly
            Me.Pattern = f.Scheduler_Monat1.SchedulePattern

        End Select

        ' Creates the VirtualMachines row if it is still missing, so that SaveTask stores a
        ' non-zero VirtualMachineID.
        If (m_VirtualMachineID = 0) Then
          If (Me.m_UUID <> String.Empty) Then
            SaveMachine()
          End If
        End If

        If (m_TaskID > 0) Then
          ' For an existing plan, its jobs are deleted through DataTool.DeleteTaskJobs, with a job
          ' type value of 0, before the row is rewritten.
          DataTool.DeleteTaskJobs(m_TaskID, CType(0, eJobTypes))
        End If
        If (Not SaveTask()) Then
          ret = Windows.Forms.DialogResult.Abort
        Else
          ret = Windows.Forms.DialogResult.OK
        End If
      End If
    Catch ex As Exception
    Finally
      ' The Finally block restores the cursor even when an exception was swallowed by the empty
      ' Catch.
      Cursor.Current = Cursors.Default
    End Try
    Return ret
  End Function


  Private Sub TryResolveMachine(ByVal ServerID As Integer, ByVal VMUUID As String)
    Dim tr As Threading.Thread = New Threading.Thread(AddressOf BGTryResolveMachine)
    ' As a background thread it does not keep the process alive. It starts as soon as LoadTask
    ' runs, while the loaded fields are still being set.
    tr.IsBackground = True
    tr.Start(New Object() {ServerID, VMUUID})
  End Sub

  ''' <summary>
  ''' Runs off the UI thread when started by TryResolveMachine, and on the calling thread from
  ''' EditTask. It writes the name and machine ID fields directly. It uses
  ''' MainApp.XenDataTool rather than this item's DataTool, and all errors are swallowed. A known
  ''' machine only gets its stored name; an unknown one is looked up on the host by UUID and stored.
  ''' </summary>
  Private Sub BGTryResolveMachine(ByVal Para() As Object)
    Try
      If (MainApp.XenDataTool Is Nothing) Then Exit Sub
      Dim serverid As Integer = CInt(Para(0))
      Dim VMUUID As String = CStr(Para(1))

      If (serverid > 0) AndAlso (VMUUID <> String.Empty) Then
        Dim Server = MainApp.XenDataTool.GetServerInfo(serverid)
        If (Server IsNot Nothing) Then
          ' A result of 0 means the UUID is not yet in VirtualMachines, so the name is fetched
          ' from the server.
          Dim vmid As Integer = CInt(MainApp.XenDataTool.GetVMDByUIID(VMUUID, 0))
          If (vmid = 0) Then
            Dim sess = Server.NewSession()
            Try
              Dim vmRef As XenAPI.XenRef(Of XenAPI.VM) = XenAPI.VM.get_by_uuid(sess, VMUUID)
              Dim Name As String = XenAPI.VM.get_name_label(sess, vmRef.opaque_ref)
              If (Name <> String.Empty) Then
                Dim vmid_new As Integer = MainApp.XenDataTool.SaveVirtualMachine(serverid, VMUUID, Name)
                ' The name and ID fields change only when SaveVirtualMachine returns a non-zero
                ' row ID.
                If (vmid_new <> 0) Then
                  m_VirtuellMachineName = Name
                  m_VirtualMachineID = vmid_new
                End If
              End If
            Finally
              ' The session is logged out even when get_by_uuid or get_name_label throws. The
              ' outer Catch then swallows that error.
              sess.logout()
            End Try
            sess = Nothing
          Else
            Dim vmName As String = MainApp.XenDataTool.GetVMNamebyMachineID(vmid)
            If (vmName <> String.Empty) Then
              m_VirtuellMachineName = vmName
            End If
          End If
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Inserts the name, server ID and UUID, then reads back the new row ID. Any error is shown in a
  ''' message box and leaves m_VirtualMachineID unchanged.
  ''' </summary>
  Private Sub SaveMachine()
    Try
      Dim cmd As SQLite.SQLiteCommand

      If (m_UUID <> String.Empty) Then
        If (Me.DataTool.Connection.State <> ConnectionState.Open) Then
          Me.DataTool.Connection.Open()
        End If
        cmd = New SQLite.SQLiteCommand
        cmd.Connection = Me.DataTool.Connection
        cmd.Parameters.Add("DisplayName", DbType.String, 100).Value = m_VirtuellMachineName
        cmd.Parameters.Add("ServerID", DbType.Int32).Value = m_ServerID
        cmd.Parameters.Add("UUID", DbType.String, 255).Value = m_UUID
        cmd.CommandText = Me.DataTool.Build_SQL_INSERT_Command("VirtualMachines", cmd.Parameters)
        If (cmd.ExecuteNonQuery > 0) Then
          ' last_insert_rowid is tracked per connection, so it is read on the same connection
          ' straight after the INSERT.
          cmd.CommandText = "SELECT last_insert_rowid();"
          m_VirtualMachineID = CInt(cmd.ExecuteScalar)
        End If
        cmd.Dispose()
      End If
    Catch ex As Exception
      MessageBox.Show(ex.Message)
      Exit Sub
    Finally
    End Try
  End Sub

  Private Function GetVirtualMachineID() As Integer
    Try
      Dim cmd As SQLite.SQLiteCommand
      Dim rd As SQLite.SQLiteDataReader
      ' The positional ? parameters are bound in the order they are added: UUID first, then
      ' SERVERID.
      cmd = New SQLite.SQLiteCommand("SELECT ID FROM VirtualMachines WHERE (UUID=?) AND (SERVERID=?)", Me.DataTool.Connection)
      cmd.Parameters.Add("UUID", DbType.String).Value = m_UUID
      cmd.Parameters.Add("SERVERID", DbType.Int32).Value = m_ServerID
      If (Me.DataTool.Connection.State <> ConnectionState.Open) Then
        Me.DataTool.Connection.Open()
      End If
      rd = cmd.ExecuteReader
      If (rd.HasRows) Then
        ' If several rows match, the last one read wins.
        Do While (rd.Read)
          GetVirtualMachineID = CInt(rd("ID"))
        Loop
      Else
        GetVirtualMachineID = 0
      End If
      rd.Close()
      cmd.Dispose()
    Catch ex As Exception
      MessageBox.Show("Fehler beim lesen der VMID" & vbCrLf & vbCrLf & ex.Message)
      Exit Function
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Returns True as soon as the INSERT or UPDATE runs. A later failure in the scheduler run is
  ''' swallowed and does not change that result. Any earlier error shows a message box and returns
  ''' False.
  ''' </summary>
  Private Function SaveTask() As Boolean
    Try
      If (Me.DataTool.Connection.State <> ConnectionState.Open) Then
        Me.DataTool.Connection.Open()
      End If

      Dim cmd As New SQLite.SQLiteCommand
      cmd.Connection = Me.DataTool.Connection

      cmd.Parameters.Add("DisplayName", DbType.String, 100).Value = m_Displayname
      cmd.Parameters.Add("ScheduleType", DbType.Int32).Value = m_SchedulerType
      cmd.Parameters.Add("Pattern", DbType.String, 255).Value = Me.Pattern
      cmd.Parameters.Add("FileSavePath", DbType.String, 255).Value = m_FileSavePath
      cmd.Parameters.Add("FileSavePathSub", DbType.String, 255).Value = m_FileSavePathSub
      If (m_NextBackupDate Is Nothing) Then
        cmd.Parameters.Add("NextBackupDate", DbType.DateTime).Value = DBNull.Value
      Else
        cmd.Parameters.Add("NextBackupDate", DbType.DateTime).Value = m_NextBackupDate
      End If

      cmd.Parameters.Add("Startdatum", DbType.DateTime).Value = m_StartDate
      cmd.Parameters.Add("VersionCount", DbType.Int32).Value = m_VersionCount
      cmd.Parameters.Add("Enabled", DbType.Boolean).Value = m_Enabled
      cmd.Parameters.Add("Compress", DbType.Boolean).Value = m_Compress
      cmd.Parameters.Add("CompressLevel", DbType.Int32).Value = m_CompressLevel

      cmd.Parameters.Add("DisplayName", DbType.String).Value = m_Displayname
      cmd.Parameters.Add("KeepSubFolder", DbType.Int16).Value = IIf(Me._KeepSubFolder, 1, 0)
      cmd.Parameters.Add("BackupType", DbType.Int32).Value = Me.BackupType
      cmd.Parameters.Add("SubFolderName", DbType.String).Value = Me._KeepSubFolderName
      cmd.Parameters.Add("UUID", DbType.String, 100).Value = m_UUID
      cmd.Parameters.Add("VirtualMachineID", DbType.Int32).Value = m_VirtualMachineID
      cmd.Parameters.Add("ServerID", DbType.Int32).Value = m_ServerID
      ' Every save resets laststatus to Unknown.
      cmd.Parameters.Add("laststatus", DbType.Int32).Value = DataTool.eLastTaskStatus.Unknown


      ' A new plan is inserted with a null LastBackupDate. An update keys on the ID column and
      ' leaves LastBackupDate as it was, since that column is not among the parameters.
      If (m_TaskID = 0) Then
        cmd.Parameters.Add("LastBackupDate", DbType.DateTime).Value = DBNull.Value
        cmd.CommandText = Me.DataTool.Build_SQL_INSERT_Command("Scheduler", cmd.Parameters)
      Else
        cmd.CommandText = Me.DataTool.Build_SQL_UPDATE_Command("Scheduler", m_TaskID, cmd.Parameters, "ID")
      End If

      cmd.ExecuteNonQuery()
      SaveTask = True
      cmd.Dispose()

      ' Neue Sicherungsplaene direkt einplanen
      Try
        ' Errors from this scheduler run are ignored; the task row is already saved by this point.
        Dim xc As New XenBackupController(True)
        xc.RunScheduler()
        xc.Disconnect()
      Catch ex As Exception
      End Try

    Catch ex As Exception
      MessageBox.Show(ex.Message)
      SaveTask = False
      Exit Function
    Finally
    End Try
  End Function

  ''' <summary>
  ''' Fills the fields from the Scheduler row with this ID. A row whose Pattern is null is skipped
  ''' entirely, and any exception is swallowed, which can leave the fields partly loaded.
  ''' </summary>
  Private Sub LoadTask()
    Try
      Dim cmd As New SQLite.SQLiteCommand("SELECT * FROM Scheduler WHERE ID=?", Me.DataTool.Connection)
      Dim rd As SQLite.SQLiteDataReader

      cmd.Parameters.Add("ID", DbType.Int32).Value = TaskID
      If (Me.DataTool.Connection.State <> ConnectionState.Open) Then
        Me.DataTool.Connection.Open()
      End If
      rd = cmd.ExecuteReader
      If (rd.HasRows) Then
        Do While (rd.Read)


          If (Not IsDBNull(rd("Pattern"))) Then
            ' The type is read before the pattern is parsed below, because that parse branches on
            ' SchedulerType.
            m_SchedulerType = CType(CInt(rd("ScheduleType")), eSchedulerType)
            m_Displayname = CStr(rd("Displayname"))
            m_FileSavePath = CStr(rd("FileSavePath"))
            m_FileSavePathSub = CStr(Me.DataTool.CheckNull(rd("FileSavePathSub"), String.Empty))
            m_ServerID = CInt(rd("ServerID"))
            m_StartDate = CDate(rd("Startdatum"))
            ' Null dates become New Date(0). EditTask's test against New Date(0) treats that value
            ' as no next date.
            m_LastBackupDate = Me.DataTool.CheckNull(rd("LastBackupDate"), New Date(0))
            m_NextBackupDate = Me.DataTool.CheckNull(rd("NextBackupDate"), New Date(0))
            m_VersionCount = CInt(rd("Versioncount"))
            m_VirtualMachineID = CInt(rd("VirtualMachineID"))
            m_UUID = CStr(rd("UUID"))
            ' Enabled is true only when the column equals 1.
            m_Enabled = (rd("Enabled") = 1)
            ' An item built from an ID has no name yet at this point, so any plan with a UUID and
            ' a server ID starts a background name lookup.
            If (m_VirtuellMachineName = String.Empty _
              AndAlso (m_UUID <> String.Empty _
                AndAlso (m_ServerID > 0))) Then
              TryResolveMachine(m_ServerID, m_UUID)
            End If
            m_Compress = CBool(Me.DataTool.CheckNull(rd("Compress"), False))
            m_CompressLevel = CInt(Me.DataTool.CheckNull(rd("CompressLevel"), 0))
            ' A KeepSubFolder value of 1 means true, and null becomes 0, which means false.
            Me._KeepSubFolder = (Me.DataTool.CheckNull(rd("KeepSubFolder"), 0) = 1)
            Me._KeepSubFolderName = CStr(Me.DataTool.CheckNull(rd("SubFolderName"), "Current"))
            Me._BackupType = CType(CInt(Me.DataTool.CheckNull(rd("BackupType"), eXenBackupType.BACKUPTYPE_XVA)), eXenBackupType)


            ' The pattern is parsed the same way as in the Pattern setter. For example, a weekly
            ' "2|17" gives an interval of 2 with Monday and Friday.
            Dim Arr() As String = CType(rd("pattern").split("|"), String())
            Select Case SchedulerType
              Case eSchedulerType.SchedulerOnce
              Case eSchedulerType.SchedulerDaily
                m_DailyValue = CInt(Arr(0))
              Case eSchedulerType.SchedulerMonthly
                m_MonthlyValue = CInt(Arr(0))
              Case eSchedulerType.SchedulerWeekly
                m_WeeklyValue = CInt(Arr(0))
                m_WeeklyBit = CType(CInt(Arr(1)), eWeeklyBits)
            End Select

          End If
        Loop
      End If
      rd.Close()
      cmd.Dispose()

    Catch ex As Exception
      Exit Sub
    Finally
    End Try
  End Sub


End Class
End Namespace
