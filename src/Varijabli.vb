''' <summary>
''' Holds the assembly-wide constants and shared fields: one-character item codes, timing and buffer
''' sizes, two message marker bytes, several byte-coded tables, a key and IV pair, and column-name
''' arrays. Because Varijabli is a Module, its members are shared and can be named without the
''' module prefix anywhere in the assembly. Each table is a Structure that holds only constants, so
''' it serves as a named group such as ClientRequest.Add rather than as a value. Some tables reuse
''' numbers, so a code's meaning depends on which table it is read against.
''' </summary>
Module Varijabli

    ''' <summary>
    ''' Each of the four codes is a different single character, so comparing against them never
    ''' confuses one kind with another.
    ''' </summary>
    Friend Const GUID_Controllers As String = "C"
    Friend Const GUID_Doors As String = "D"
    Friend Const GUID_Readers As String = "R"
    Friend Const GUID_Users As String = "U"


    '''<summary>One second tick because of timers</summary>
    Friend Const glngSekundaTick As Long = 10000000

    ''' <summary>
    ''' Evaluates to 300,000,000 from Integer literals at compile time, within the Integer limit of
    ''' 2,147,483,647; one more factor of 10 would overflow and fail to compile. In the 100 ns units
    ''' that make glngSekundaTick one second (10,000,000 × 100 ns), it is 30 seconds.
    ''' </summary>
    Friend Const lngBeaconWaitTime As Long = 300 * 1000 * 1000

    ''' <summary>
    ''' 500,000,000 still fits in an Integer; counted in bytes it is about 477 MiB, all reserved at
    ''' once by anything allocated at this size.
    ''' </summary>
    Friend Const MESSAGE_BUFFER_SIZE As Integer = 500000000

    ''' <summary>
    ''' Decimal 33, while EndMessageByte is the ASCII line-feed code, decimal 10, so the two markers
    ''' differ.
    ''' </summary>
    Friend Const gStartByte As Byte = &H21
    Friend Const EndMessageByte As Byte = &HA

    ''' <summary>
    ''' A Const inside a Structure with no modifier is Public, so each code is reachable as
    ''' ClientRequest.Name within the assembly. Values here are not unique across groups, so the
    ''' byte alone does not pick one meaning.
    ''' </summary>
    Friend Structure ClientRequest
        ''' <summary>
        ''' Failure and Sucess sit at the two ends of the Byte range, 0 and 255.
        ''' </summary>
        Const Failure As Byte = 0
        Const Sucess As Byte = 255
        ''' <summary>
        ''' Add, Edit and Delete use 1, 2 and 3, the same numbers as ServerResponse.Added, Edited
        ''' and Deleted.
        ''' </summary>
        Const Add As Byte = 1
        Const Edit As Byte = 2
        Const Delete As Byte = 3

        'system commands
        Const EWSSendConfigToDevice As Byte = 4
        ''' <summary>
        ''' The reader commands below reuse 4, 7 and 8 from this group; in a Select Case that lists
        ''' both names, only the first matching Case runs.
        ''' </summary>
        Const EWSResetAPB As Byte = 5
        Const EWSReloadKeys As Byte = 6
        Const EWSCheckVersion As Byte = 7
        Const EWSReadSettings As Byte = 8
        Const EWSSetTime As Byte = 9
        Const EWSSetKeylengthToAll As Byte = 10
        Const EWSSetTimeToAll As Byte = 11

        Const EWSPull As Byte = 19

        Const ReaderSendConfigToDevice As Byte = 4
        Const ReaderCheckVersion As Byte = 7
        Const ReaderReadSettings As Byte = 8
        Const ReaderCalibrateSensor As Byte = 18
        Const EnrollFinger As Byte = 44
        Const MemoryStatus As Byte = 49
        Const DeleteAllFingers As Byte = 50
        Const DeleteAllKeycodes As Byte = 51
        Const UploadUsers As Byte = 52

        'outputs
        Const DoorReleaseLock As Byte = 12
        Const DoorLock As Byte = 13
        Const DoorUnlock As Byte = 14
        Const OutputActivate As Byte = 15
        Const OutputEnable As Byte = 16
        Const OutputDisable As Byte = 17

        Const GetUserEvents As Byte = 20
        Const Addevent As Byte = 21
        Const DeleteEvent As Byte = 22

        Const GetAbsences As Byte = 23

        Const EWSSetRatio As Byte = 24

        'EMAIL
        Const MailSettings As Byte = 25

        'System parameters
        Const SystemParameters As Byte = 41

        'reports
        Const AccessReport As Byte = 27
        ''' <summary>
        ''' 28 is reused by ClientCredentials, and 41 to 43 at the end of this block are reused by
        ''' SystemParameters, GetPrinters and TestMail.
        ''' </summary>
        Const SystemReport As Byte = 28
        Const HardwareReport As Byte = 29
        Const IOReports As Byte = 30
        Const EvacuationReport As Byte = 31
        Const TADetailedReport As Byte = 32
        Const TAShortReport As Byte = 33
        Const TAAbsencesReport As Byte = 34
        Const TAEventsReport As Byte = 35
        Const TAManualEventsReport As Byte = 36
        Const TAFirstLastReport As Byte = 37
        Const TAMasterReport As Byte = 38
        Const TAInOutReport As Byte = 39
        Const TASummaryReport As Byte = 40
        Const TAAttendanceReport As Byte = 41
        Const TAAbsent2 As Byte = 42
        Const TAMaster2Report As Byte = 43


        'printers
        Const GetPrinters As Byte = 42

        'find mail settings and test it
        Const TestMail As Byte = 43

        'network upload
        Const SearchPortals As Byte = 45
        Const ReadPortalSettings As Byte = 46
        Const SendPortalSettings As Byte = 47
        Const SearchDevices As Byte = 48

        'pending updates
        Const GetPendingUpdates As Byte = 53
        Const DeletePendingUpdates As Byte = 54
        Const GetAllRockeys As Byte = 55

        Const DeleteExpiredUsersFromReader As Byte = 56

        'server
        Const ClientCredentials As Byte = 28
        ''' <summary>
        ''' Server codes run from 56 to 59, with 56 shared with DeleteExpiredUsersFromReader.
        ''' </summary>
        Const DisconnectFromServer As Byte = 56
        Const RestartServer As Byte = 57
        Const TestTask As Byte = 58
        Const Portals_Controllers_Online_Status As Byte = 59


        Const GetServerCOMPorts As Byte = 84
        Const HardwareCommunication_START As Byte = 85
        Const HardwareCommunication_STOP As Byte = 86

        Const UserTextLog_GET As Byte = 87
        Const UserTextLog_ADD As Byte = 88

        Const DeleteAllUsersFingers As Byte = 89 '(sends command to all readers to delete all users fingers)

        'datatables
        Const dtAccessLevels As Byte = 0
        ''' <summary>
        ''' Datatable indexes run from 0 to 25, giving 26 tables, over the same bytes as Failure,
        ''' Add, Edit, Delete and the early commands.
        ''' </summary>
        Const dtAreas As Byte = 1
        Const dtControllers As Byte = 2
        Const dtDepartment As Byte = 3
        Const dtDoors As Byte = 4
        Const dtFI As Byte = 5
        Const dtFO As Byte = 6
        Const dtHolidaysTA As Byte = 7
        Const dtOperators As Byte = 8
        Const dtPortals As Byte = 9
        Const dtPrinters As Byte = 10
        Const dtReaders As Byte = 11
        Const dtReports As Byte = 12
        Const dtShifts As Byte = 13
        Const dtSistem As Byte = 14
        Const dtSites As Byte = 15
        Const dtTasks As Byte = 16
        Const dtUsers As Byte = 17
        Const dtWiegand As Byte = 18
        Const dtWorkgroups As Byte = 19
        Const dtEvents As Byte = 20
        Const dtTAEvents As Byte = 21
        Const dtUsersLocation As Byte = 22
        Const dtMaps As Byte = 23
        Const dtMapDetails As Byte = 24
        Const dtReaderTypes As Byte = 25
    End Structure

    ''' <summary>
    ''' Item kinds fall into ranges: 0 to 6 for the connection and hardware items, 10 and 11, 20 to
    ''' 160 for configuration data, 200 to 204, 220 to 225, and 253 to 255. No two names here share
    ''' a value.
    ''' </summary>
    Friend Structure CommandForItem
        ''' <summary>
        ''' A Byte that was never assigned holds 0, so it compares equal to Connection.
        ''' </summary>
        Const Connection As Byte = 0
        Const Portal As Byte = 1
        Const Controller As Byte = 2
        Const Door As Byte = 3
        Const Reader As Byte = 4
        Const Input As Byte = 5
        Const Output As Byte = 6

        '   obrada nedostupna kontrolerima
        Const FirmwareUpdate As Byte = 10

        Const TACalculation As Byte = 11

        '   potrebno za web plugin
        Const Datatable As Byte = 20
        Const Site As Byte = 50
        Const Area As Byte = 51
        Const Map As Byte = 60
        Const TimeZones As Byte = 100
        Const Holidays As Byte = 101
        Const AccessLevel As Byte = 110
        Const User As Byte = 115 'podrazumjeva se da uvijek ide kartica, key, fingerprint
        Const Department As Byte = 120
        Const Operators As Byte = 130
        Const Reports As Byte = 150
        Const ReportTemplate As Byte = 160

        Const Workgroup As Byte = 200
        Const Shift As Byte = 201
        Const TAHoliday As Byte = 202
        Const AllDayAbsence As Byte = 203
        Const ManualPunch As Byte = 204

        Const Wiegand As Byte = 220
        Const Sistem As Byte = 221
        Const Printers As Byte = 222
        Const Tasks As Byte = 223
        Const PendingUpdates As Byte = 224
        Const Rockey As Byte = 225
        ''' <summary>
        ''' 253, 254 and 255 end at Byte.MaxValue, so no code can be added above HardwareEvents.
        ''' </summary>
        Const HardwareCommunication As Byte = 253
        Const HardwareResponse As Byte = 254
        Const HardwareEvents As Byte = 255

    End Structure

    ''' <summary>
    ''' Most event numbers are Integer, but the five door lock and timezone events are Byte in hex.
    ''' Byte widens to Integer implicitly, so both compare directly with an Integer event number.
    ''' Every value fits in 0 to 255.
    ''' </summary>
    Friend Structure HardwareEvents

        'Samo za setove:
        Const Time_changed_by_PC As Integer = 1
        Const Time_changed_by_DST As Integer = 2

        'For APB:
        Const APB_reset_by_Function_Card As Integer = 3

        'For alarm:
        Const Alarm_reset_by_Function_Card As Integer = 4

        'General input:
        Const Enter As Integer = 20
        ''' <summary>
        ''' Exit is a reserved keyword in Visual Basic, so a bare Exit name would need brackets.
        ''' </summary>
        Const Exit_Event As Integer = 21

        'general output
        Const Activated_output As Integer = 30

        Const Shift_start As Integer = 40            ' lifetime Start of shift
        Const Shift_end As Integer = 41              ' lifetime Shift end
        Const Break As Integer = 42                  ' lifetime Shift break
        Const Break_end As Integer = 43              ' lifetime Shift break end
        Const Official_leave As Integer = 45         ' lifetime Official leave
        Const Private_leave As Integer = 46          ' lifetime Private leave
        Const Official_return As Integer = 47        ' lifetime Official return
        Const Private_return As Integer = 48         ' lifetime Private return

        Const Free_access As Integer = 49            ' lifetime Free Access

        'For user events
        Const Access_granted As Integer = 50
        ''' <summary>
        ''' Denial reasons run from 51 to 63, right after Access_granted at 50, so 50 to 63 covers
        ''' every access result listed here.
        ''' </summary>
        Const Access_denied_no_authorisation As Integer = 51
        Const Access_denied_Wrong_user_TZ As Integer = 52
        Const Access_denied_APB As Integer = 53
        Const Access_denied_Mantrap As Integer = 54
        Const Access_denied_Wrong_password As Integer = 55
        Const Access_denied_Card_expired As Integer = 56
        Const Access_denied_ID_unknown As Integer = 57
        Const Access_denied_User_Suspended As Integer = 58
        Const Access_denied_wrong_door_TZ As Integer = 59
        Const Access_denied_Extended_Mantrap As Integer = 60
        Const Access_denied_Door_is_locked As Integer = 61
        Const Access_denied_Bad_Access_Code As Integer = 62
        Const Access_denied_Door_Disabled As Integer = 63

        'For doors
        Const Door_open As Integer = 128
        ''' <summary>
        ''' Door codes start at 128 with Door_open and run up to 154.
        ''' </summary>
        Const Door_forced As Integer = 129
        Const Door_left_open_alarm_1 As Integer = 130
        Const Door_open_too_long_alarm_2 As Integer = 131
        Const PB_on As Integer = 132
        Const Door_Closed As Integer = 133
        Const Free_in_ON As Integer = 134
        Const Free_in_OFF As Integer = 135
        Const Door_opened_by_PC As Integer = 136
        Const Door_Locked_by_PC As Integer = 137
        Const Door_Unlocked_by_PC As Integer = 138
        Const Fr_Out_ON As Integer = 139
        Const Fr_Out_OFF As Integer = 140
        Const FR_OUT_ON_by_PC As Integer = 141
        Const Disabled_FR_OUT_by_PC As Integer = 142
        Const Enabled_FR_OUT_by_PC As Integer = 143
        Const APB_reset_by_PowerUp As Integer = 144
        Const APB_reset_by_Timeout As Integer = 145
        Const APB_reset_by_PC As Integer = 146
        Const APB_reset_by_FreeInput As Integer = 148
        ''' <summary>
        ''' &amp;H96 to &amp;H9A are decimal 150 to 154, continuing the door sequence after 148.
        ''' </summary>
        Const Door_Locked As Byte = &H96
        Const Door_Unlocked As Byte = &H97
        Const Door_Unlocked_By_Timezone As Byte = &H98
        Const Door_Unblock_By_Timezone As Byte = &H99
        Const Door_Block_By_Timezone As Byte = &H9A

        'some more inputs and reader events
        Const Fire_input_ON As Integer = 180
        Const Fire_input_OFF As Integer = 181
        Const Max_illegal_attempts_reader_disabled As Integer = 182
        Const Reader_unblocked As Integer = 183
        Const Unit_closed_tamper As Integer = 184
        Const Unit_opened_tamper As Integer = 185
        Const Firmware_Upgrade_Success As Integer = 190
        Const Firmware_Upgrade_Canceled As Integer = 191
        Const Firmware_Upgrade_Timeout As Integer = 192
        Const Firmware_Upgrade_Failed As Integer = 193

        'controller errors
        Const SRAM_error As Integer = 200  'also controller
        Const Reader_error As Integer = 201
        Const No_timezones_assigned_to_controller As Integer = 202
        Const RTC_Error As Integer = 203               'also controller
        Const SRAM_formatted As Integer = 204
        Const High_priority_message As Integer = 205         'also controller
        Const Power_Loss As Integer = 209
        Const System_ON As Integer = 210
        Const EEPROM_Error As Integer = 236

        ' No Place for events
        Const ID_exist As Integer = 237
        ''' <summary>
        ''' From 237 to 255 the codes report command results and refusals.
        ''' </summary>
        Const Access_Code_exist As Integer = 238           'also controller
        Const Bad_event_date As Integer = 244
        Const Bad_firmware_CRC As Integer = 245
        Const Bad_firmware_header As Integer = 246
        Const Events_memory_full As Integer = 247
        Const User_memory_full As Integer = 248
        Const Cannot_be_performed As Integer = 249
        Const Unknown_command As Integer = 250
        Const No_events_in_memory As Integer = 251
        Const User_ID_not_found As Integer = 252
        Const Wrong_values As Integer = 253
        Const CRC_error As Integer = 254
        Const OK As Integer = 255
    End Structure

    ''' <summary>
    ''' Reply codes; unlike ClientRequest, no two names here share a value, so each byte maps back
    ''' to exactly one name.
    ''' </summary>
    Friend Structure ServerResponse
        Const Added As Byte = 1
        Const Edited As Byte = 2
        Const Deleted As Byte = 3
        Const ConnectedToServer As Byte = 10
        Const AlreadyConnectedToServer As Byte = 11
        Const IncorectOperatorNameOrPassword As Byte = 12
        Const VersionMismatch As Byte = 13
        Const InvalidRockey_HID As Byte = 14
        Const ServerIsRestarting As Byte = 15


        ''' <summary>
        ''' Online states use the even values 30 and 32 and offline states the odd values 31 and 33.
        ''' </summary>
        Const EWS_Online As Byte = 30
        Const EWS_Offline As Byte = 31
        Const Portal_Online As Byte = 32
        Const Portal_Offline As Byte = 33
        Const Portals_Controllers_Status As Byte = 34

        ''' <summary>
        ''' Firmware and TA calculation progress take consecutive values 78 to 84;
        ''' FireReportLanguage jumps to 120 while ShowFireReport stays at 85.
        ''' </summary>
        Const FirmwareUpdateStarted As Byte = 78
        Const FirmwareUpdateFinished As Byte = 79
        Const TACalculationRejected As Byte = 80
        Const TACalculationPercent As Byte = 81
        Const TACalculationWrittingData As Byte = 82
        Const TACalculationFinished As Byte = 83
        Const TACalculationInProgress As Byte = 84
        Const ShowFireReport As Byte = 85
        Const FireReportLanguage As Byte = 120

        Const FingerEnrolled_Success As Byte = 86
        Const FingerEnrolled_Failed As Byte = 87
        Const UserTextLog_LOAD As Byte = 88
        Const UserTextLog_ADDED As Byte = 89


        'Subitem moguce obrade
        Const subConfigureIt As Byte = 100
        ''' <summary>
        ''' Sub codes form an unbroken run from 100 to 119 that ends right below FireReportLanguage
        ''' at 120.
        ''' </summary>
        Const subSetupTZ As Byte = 101                    'sve u vremenskim ograničenjima
        Const subSetupHolidays As Byte = 102              'svi praznici i iznimke
        Const subReloadUsers As Byte = 103                'svi useri
        Const subUploadUser As Byte = 104                 'svi useri
        Const subCheckControllerVersion As Byte = 105
        Const subReadEWSParameters As Byte = 106

        Const subOpenDoor As Byte = 107
        Const subLockDoor As Byte = 108
        Const subUnlockDoor As Byte = 109
        Const subFOActivate As Byte = 110
        Const subFODisable As Byte = 111
        Const subFOEnable As Byte = 112

        Const subCheckReaderOnline As Byte = 113
        Const subRead_Properties_From_BioX As Byte = 114
        Const subConfigure_Readers As Byte = 115
        Const subCalibrateSensor As Byte = 116
        Const subConfigure_Readers_Keylenght As Byte = 117

        Const ManualPunch_UserEvents As Byte = 118

        Const AllDayAbsences_MonthlyAbsences As Byte = 119

        ''' <summary>
        ''' Error replies count down from 255 to 248, above every success and progress code, none of
        ''' which exceeds 120.
        ''' </summary>
        Const RecordDoesNotExist As Byte = 255
        Const CannotReadDataFromClient As Byte = 254
        Const ErrorInProcessingData As Byte = 253
        Const DuplicateName As Byte = 252
        Const DuplicateSerial As Byte = 251
        Const DeviceUpdateAborted As Byte = 250
        Const RequestRefused As Byte = 249
        Const DuplicateDate As Byte = 248
    End Structure

    ''' <summary>
    ''' Arrays cannot be Const, so the key and IV are Friend fields of 16 bytes each, 128 bits: the
    ''' AES block size and the AES-128 key length. Any code in the assembly can change their
    ''' elements or replace the arrays.
    ''' </summary>
    Friend AES_KEY_Predefined As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Friend AES_IV As Byte() = {&H58, &H36, &HDE, &H41, &H8, &H2D, &H13, &H8, &H43, &H17, &HC8, &H90, &H4E, &HA, &H64, &H6E}

    ''' <summary>
    ''' Public inside a module with no access modifier reaches only the assembly, because the module
    ''' defaults to Friend. The array is mutable, and code that indexes it by position depends on
    ''' this order of eight names.
    ''' </summary>
    Public arrUserDataColumns As String() = New String() {"RedBr", "Name", "Start", "Stop", "Foto", "Department", "ID", "Detail2"}

    ''' <summary>
    ''' RedBr and Name come first here as in arrUserDataColumns, so indexes 0 and 1 name the same
    ''' columns in both arrays.
    ''' </summary>
    Public arrControllerDataColumns As String() = New String() {"RedBr", "Name", "Portal"}

End Module
