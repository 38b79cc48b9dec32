
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class Resources
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RenreRo.Resources", GetType(Resources).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Friend Shared ReadOnly Property ActivateOutput1() As String
        Get
            Return ResourceManager.GetString("ActivateOutput1", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ActivateOutput2() As String
        Get
            Return ResourceManager.GetString("ActivateOutput2", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property [Address]() As String
        Get
            Return ResourceManager.GetString("Address", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property AddressToolTip() As String
        Get
            Return ResourceManager.GetString("AddressToolTip", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ClientInstanceIsNull() As String
        Get
            Return ResourceManager.GetString("ClientInstanceIsNull", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Command_Access() As String
        Get
            Return ResourceManager.GetString("Command_Access", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Command12() As String
        Get
            Return ResourceManager.GetString("Command12", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Command13() As String
        Get
            Return ResourceManager.GetString("Command13", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Command14() As String
        Get
            Return ResourceManager.GetString("Command14", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Department() As String
        Get
            Return ResourceManager.GetString("Department", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DisableOutput1() As String
        Get
            Return ResourceManager.GetString("DisableOutput1", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DisableOutput2() As String
        Get
            Return ResourceManager.GetString("DisableOutput2", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EmptyUserNameMessage() As String
        Get
            Return ResourceManager.GetString("EmptyUserNameMessage", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EnableOutput1() As String
        Get
            Return ResourceManager.GetString("EnableOutput1", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property EnableOutput2() As String
        Get
            Return ResourceManager.GetString("EnableOutput2", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ErrorSendingCommand() As String
        Get
            Return ResourceManager.GetString("ErrorSendingCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ErrorSendingDoorCommand() As String
        Get
            Return ResourceManager.GetString("ErrorSendingDoorCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ErrorSendingOutputCommand() As String
        Get
            Return ResourceManager.GetString("ErrorSendingOutputCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_AccessControlAccessDeniedCredential() As String
        Get
            Return ResourceManager.GetString("Event_AccessControlAccessDeniedCredential", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_AccessControlAccessDeniedCredentialNotFound() As String
        Get
            Return ResourceManager.GetString("Event_AccessControlAccessDeniedCredentialNotFound", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_AccessControlAccessGrantedCredential() As String
        Get
            Return ResourceManager.GetString("Event_AccessControlAccessGrantedCredential", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_AccessPointDisabled() As String
        Get
            Return ResourceManager.GetString("Event_AccessPointDisabled", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_AccessPointEnabled() As String
        Get
            Return ResourceManager.GetString("Event_AccessPointEnabled", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_ControllerConnectionEstablished() As String
        Get
            Return ResourceManager.GetString("Event_ControllerConnectionEstablished", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_ControllerConnectionLost() As String
        Get
            Return ResourceManager.GetString("Event_ControllerConnectionLost", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorAlarmDoorOpenTooLong() As String
        Get
            Return ResourceManager.GetString("Event_DoorAlarmDoorOpenTooLong", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorAlarmForcedOpen() As String
        Get
            Return ResourceManager.GetString("Event_DoorAlarmForcedOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorAlarmNormal() As String
        Get
            Return ResourceManager.GetString("Event_DoorAlarmNormal", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorModeLocked() As String
        Get
            Return ResourceManager.GetString("Event_DoorModeLocked", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorModeUnlocked() As String
        Get
            Return ResourceManager.GetString("Event_DoorModeUnlocked", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorStateClosed() As String
        Get
            Return ResourceManager.GetString("Event_DoorStateClosed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorStateForcedOpen() As String
        Get
            Return ResourceManager.GetString("Event_DoorStateForcedOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorStateOpen() As String
        Get
            Return ResourceManager.GetString("Event_DoorStateOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_DoorStateUnknown() As String
        Get
            Return ResourceManager.GetString("Event_DoorStateUnknown", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_ServerConnected() As String
        Get
            Return ResourceManager.GetString("Event_ServerConnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_ServerConnecting() As String
        Get
            Return ResourceManager.GetString("Event_ServerConnecting", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event_ServerDisconnected() As String
        Get
            Return ResourceManager.GetString("Event_ServerDisconnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1() As String
        Get
            Return ResourceManager.GetString("Event1", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event10001() As String
        Get
            Return ResourceManager.GetString("Event10001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event10002() As String
        Get
            Return ResourceManager.GetString("Event10002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event10102() As String
        Get
            Return ResourceManager.GetString("Event10102", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event11002() As String
        Get
            Return ResourceManager.GetString("Event11002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event12002() As String
        Get
            Return ResourceManager.GetString("Event12002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event128() As String
        Get
            Return ResourceManager.GetString("Event128", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event129() As String
        Get
            Return ResourceManager.GetString("Event129", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event13002() As String
        Get
            Return ResourceManager.GetString("Event13002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event130() As String
        Get
            Return ResourceManager.GetString("Event130", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event131() As String
        Get
            Return ResourceManager.GetString("Event131", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event132() As String
        Get
            Return ResourceManager.GetString("Event132", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event133() As String
        Get
            Return ResourceManager.GetString("Event133", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event134() As String
        Get
            Return ResourceManager.GetString("Event134", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1341() As String
        Get
            Return ResourceManager.GetString("Event1341", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1342() As String
        Get
            Return ResourceManager.GetString("Event1342", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event135() As String
        Get
            Return ResourceManager.GetString("Event135", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1351() As String
        Get
            Return ResourceManager.GetString("Event1351", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1352() As String
        Get
            Return ResourceManager.GetString("Event1352", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event136() As String
        Get
            Return ResourceManager.GetString("Event136", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event137() As String
        Get
            Return ResourceManager.GetString("Event137", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event138() As String
        Get
            Return ResourceManager.GetString("Event138", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event139() As String
        Get
            Return ResourceManager.GetString("Event139", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1391() As String
        Get
            Return ResourceManager.GetString("Event1391", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1392() As String
        Get
            Return ResourceManager.GetString("Event1392", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event140() As String
        Get
            Return ResourceManager.GetString("Event140", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event14003() As String
        Get
            Return ResourceManager.GetString("Event14003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1401() As String
        Get
            Return ResourceManager.GetString("Event1401", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1402() As String
        Get
            Return ResourceManager.GetString("Event1402", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event141() As String
        Get
            Return ResourceManager.GetString("Event141", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1411() As String
        Get
            Return ResourceManager.GetString("Event1411", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1412() As String
        Get
            Return ResourceManager.GetString("Event1412", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event142() As String
        Get
            Return ResourceManager.GetString("Event142", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1421() As String
        Get
            Return ResourceManager.GetString("Event1421", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1422() As String
        Get
            Return ResourceManager.GetString("Event1422", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event143() As String
        Get
            Return ResourceManager.GetString("Event143", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1431() As String
        Get
            Return ResourceManager.GetString("Event1431", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event1432() As String
        Get
            Return ResourceManager.GetString("Event1432", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event144() As String
        Get
            Return ResourceManager.GetString("Event144", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event145() As String
        Get
            Return ResourceManager.GetString("Event145", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event146() As String
        Get
            Return ResourceManager.GetString("Event146", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event148() As String
        Get
            Return ResourceManager.GetString("Event148", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event150() As String
        Get
            Return ResourceManager.GetString("Event150", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event151() As String
        Get
            Return ResourceManager.GetString("Event151", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event152() As String
        Get
            Return ResourceManager.GetString("Event152", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event153() As String
        Get
            Return ResourceManager.GetString("Event153", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event154() As String
        Get
            Return ResourceManager.GetString("Event154", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event180() As String
        Get
            Return ResourceManager.GetString("Event180", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event181() As String
        Get
            Return ResourceManager.GetString("Event181", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event182() As String
        Get
            Return ResourceManager.GetString("Event182", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event183() As String
        Get
            Return ResourceManager.GetString("Event183", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event184() As String
        Get
            Return ResourceManager.GetString("Event184", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event185() As String
        Get
            Return ResourceManager.GetString("Event185", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event190() As String
        Get
            Return ResourceManager.GetString("Event190", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event191() As String
        Get
            Return ResourceManager.GetString("Event191", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event192() As String
        Get
            Return ResourceManager.GetString("Event192", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event193() As String
        Get
            Return ResourceManager.GetString("Event193", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event2() As String
        Get
            Return ResourceManager.GetString("Event2", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event20() As String
        Get
            Return ResourceManager.GetString("Event20", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event200() As String
        Get
            Return ResourceManager.GetString("Event200", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event20001() As String
        Get
            Return ResourceManager.GetString("Event20001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event20002() As String
        Get
            Return ResourceManager.GetString("Event20002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event20003() As String
        Get
            Return ResourceManager.GetString("Event20003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event20004() As String
        Get
            Return ResourceManager.GetString("Event20004", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event201() As String
        Get
            Return ResourceManager.GetString("Event201", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event202() As String
        Get
            Return ResourceManager.GetString("Event202", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event203() As String
        Get
            Return ResourceManager.GetString("Event203", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event204() As String
        Get
            Return ResourceManager.GetString("Event204", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event209() As String
        Get
            Return ResourceManager.GetString("Event209", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event21() As String
        Get
            Return ResourceManager.GetString("Event21", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event210() As String
        Get
            Return ResourceManager.GetString("Event210", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event236() As String
        Get
            Return ResourceManager.GetString("Event236", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event237() As String
        Get
            Return ResourceManager.GetString("Event237", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event238() As String
        Get
            Return ResourceManager.GetString("Event238", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event244() As String
        Get
            Return ResourceManager.GetString("Event244", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event245() As String
        Get
            Return ResourceManager.GetString("Event245", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event246() As String
        Get
            Return ResourceManager.GetString("Event246", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event247() As String
        Get
            Return ResourceManager.GetString("Event247", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event248() As String
        Get
            Return ResourceManager.GetString("Event248", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event249() As String
        Get
            Return ResourceManager.GetString("Event249", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event250() As String
        Get
            Return ResourceManager.GetString("Event250", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event251() As String
        Get
            Return ResourceManager.GetString("Event251", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event252() As String
        Get
            Return ResourceManager.GetString("Event252", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event253() As String
        Get
            Return ResourceManager.GetString("Event253", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event254() As String
        Get
            Return ResourceManager.GetString("Event254", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event255() As String
        Get
            Return ResourceManager.GetString("Event255", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event3() As String
        Get
            Return ResourceManager.GetString("Event3", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event30() As String
        Get
            Return ResourceManager.GetString("Event30", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event30001() As String
        Get
            Return ResourceManager.GetString("Event30001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event30002() As String
        Get
            Return ResourceManager.GetString("Event30002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event30003() As String
        Get
            Return ResourceManager.GetString("Event30003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event31001() As String
        Get
            Return ResourceManager.GetString("Event31001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event31002() As String
        Get
            Return ResourceManager.GetString("Event31002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event4() As String
        Get
            Return ResourceManager.GetString("Event4", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event40() As String
        Get
            Return ResourceManager.GetString("Event40", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event40001() As String
        Get
            Return ResourceManager.GetString("Event40001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event40002() As String
        Get
            Return ResourceManager.GetString("Event40002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event40003() As String
        Get
            Return ResourceManager.GetString("Event40003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event41() As String
        Get
            Return ResourceManager.GetString("Event41", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event41001() As String
        Get
            Return ResourceManager.GetString("Event41001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event41002() As String
        Get
            Return ResourceManager.GetString("Event41002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42() As String
        Get
            Return ResourceManager.GetString("Event42", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42010() As String
        Get
            Return ResourceManager.GetString("Event42010", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42011() As String
        Get
            Return ResourceManager.GetString("Event42011", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42012() As String
        Get
            Return ResourceManager.GetString("Event42012", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42013() As String
        Get
            Return ResourceManager.GetString("Event42013", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42014() As String
        Get
            Return ResourceManager.GetString("Event42014", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42015() As String
        Get
            Return ResourceManager.GetString("Event42015", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42016() As String
        Get
            Return ResourceManager.GetString("Event42016", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event42017() As String
        Get
            Return ResourceManager.GetString("Event42017", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event43() As String
        Get
            Return ResourceManager.GetString("Event43", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event45() As String
        Get
            Return ResourceManager.GetString("Event45", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event45002() As String
        Get
            Return ResourceManager.GetString("Event45002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event46() As String
        Get
            Return ResourceManager.GetString("Event46", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event46002() As String
        Get
            Return ResourceManager.GetString("Event46002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event47() As String
        Get
            Return ResourceManager.GetString("Event47", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event47002() As String
        Get
            Return ResourceManager.GetString("Event47002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event48() As String
        Get
            Return ResourceManager.GetString("Event48", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event48002() As String
        Get
            Return ResourceManager.GetString("Event48002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event49() As String
        Get
            Return ResourceManager.GetString("Event49", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event49002() As String
        Get
            Return ResourceManager.GetString("Event49002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event50() As String
        Get
            Return ResourceManager.GetString("Event50", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event50001() As String
        Get
            Return ResourceManager.GetString("Event50001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event50002() As String
        Get
            Return ResourceManager.GetString("Event50002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event50003() As String
        Get
            Return ResourceManager.GetString("Event50003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event51() As String
        Get
            Return ResourceManager.GetString("Event51", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event51001() As String
        Get
            Return ResourceManager.GetString("Event51001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event51002() As String
        Get
            Return ResourceManager.GetString("Event51002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event51003() As String
        Get
            Return ResourceManager.GetString("Event51003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event52() As String
        Get
            Return ResourceManager.GetString("Event52", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event53() As String
        Get
            Return ResourceManager.GetString("Event53", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event54() As String
        Get
            Return ResourceManager.GetString("Event54", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event55() As String
        Get
            Return ResourceManager.GetString("Event55", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event56() As String
        Get
            Return ResourceManager.GetString("Event56", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event57() As String
        Get
            Return ResourceManager.GetString("Event57", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event58() As String
        Get
            Return ResourceManager.GetString("Event58", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event59() As String
        Get
            Return ResourceManager.GetString("Event59", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event60() As String
        Get
            Return ResourceManager.GetString("Event60", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event60001() As String
        Get
            Return ResourceManager.GetString("Event60001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event60002() As String
        Get
            Return ResourceManager.GetString("Event60002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event60003() As String
        Get
            Return ResourceManager.GetString("Event60003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event61() As String
        Get
            Return ResourceManager.GetString("Event61", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event62() As String
        Get
            Return ResourceManager.GetString("Event62", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event63() As String
        Get
            Return ResourceManager.GetString("Event63", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event65001() As String
        Get
            Return ResourceManager.GetString("Event65001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event65002() As String
        Get
            Return ResourceManager.GetString("Event65002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event65003() As String
        Get
            Return ResourceManager.GetString("Event65003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event70001() As String
        Get
            Return ResourceManager.GetString("Event70001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event70002() As String
        Get
            Return ResourceManager.GetString("Event70002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event70003() As String
        Get
            Return ResourceManager.GetString("Event70003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event71001() As String
        Get
            Return ResourceManager.GetString("Event71001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event71003() As String
        Get
            Return ResourceManager.GetString("Event71003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event73001() As String
        Get
            Return ResourceManager.GetString("Event73001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event73003() As String
        Get
            Return ResourceManager.GetString("Event73003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event75001() As String
        Get
            Return ResourceManager.GetString("Event75001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event75002() As String
        Get
            Return ResourceManager.GetString("Event75002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event75003() As String
        Get
            Return ResourceManager.GetString("Event75003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event80001() As String
        Get
            Return ResourceManager.GetString("Event80001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event80002() As String
        Get
            Return ResourceManager.GetString("Event80002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event80003() As String
        Get
            Return ResourceManager.GetString("Event80003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event81001() As String
        Get
            Return ResourceManager.GetString("Event81001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event81002() As String
        Get
            Return ResourceManager.GetString("Event81002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event81003() As String
        Get
            Return ResourceManager.GetString("Event81003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event82002() As String
        Get
            Return ResourceManager.GetString("Event82002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event83001() As String
        Get
            Return ResourceManager.GetString("Event83001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event83003() As String
        Get
            Return ResourceManager.GetString("Event83003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event84001() As String
        Get
            Return ResourceManager.GetString("Event84001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event84002() As String
        Get
            Return ResourceManager.GetString("Event84002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event84003() As String
        Get
            Return ResourceManager.GetString("Event84003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event90001() As String
        Get
            Return ResourceManager.GetString("Event90001", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event90002() As String
        Get
            Return ResourceManager.GetString("Event90002", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Event90003() As String
        Get
            Return ResourceManager.GetString("Event90003", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExecuteDoorCommandException() As String
        Get
            Return ResourceManager.GetString("ExecuteDoorCommandException", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExecuteOutputCommandException() As String
        Get
            Return ResourceManager.GetString("ExecuteOutputCommandException", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ExternalCommand_AccessManagement() As String
        Get
            Return ResourceManager.GetString("ExternalCommand_AccessManagement", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property FetchConfigCanceled() As String
        Get
            Return ResourceManager.GetString("FetchConfigCanceled", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property FetchConfigError() As String
        Get
            Return ResourceManager.GetString("FetchConfigError", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property HardwareCommunicationStarted() As String
        Get
            Return ResourceManager.GetString("HardwareCommunicationStarted", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property HardwareCommunicationStopped() As String
        Get
            Return ResourceManager.GetString("HardwareCommunicationStopped", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property InvalidAddress() As String
        Get
            Return ResourceManager.GetString("InvalidAddress", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property InvalidPort() As String
        Get
            Return ResourceManager.GetString("InvalidPort", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OperatorNoPermissionDoor() As String
        Get
            Return ResourceManager.GetString("OperatorNoPermissionDoor", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OperatorNoPermissionOutput() As String
        Get
            Return ResourceManager.GetString("OperatorNoPermissionOutput", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OperatorNoPermissionSystem() As String
        Get
            Return ResourceManager.GetString("OperatorNoPermissionSystem", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OperatorMELNEZO() As String
        Get
            Return ResourceManager.GetString("OperatorMELNEZO", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property OutputNotFound() As String
        Get
            Return ResourceManager.GetString("OutputNotFound", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Password() As String
        Get
            Return ResourceManager.GetString("Password", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PasswordToolTip() As String
        Get
            Return ResourceManager.GetString("PasswordToolTip", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Port() As String
        Get
            Return ResourceManager.GetString("Port", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PortToolTip() As String
        Get
            Return ResourceManager.GetString("PortToolTip", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_Card() As String
        Get
            Return ResourceManager.GetString("Property_Card", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_CardNr() As String
        Get
            Return ResourceManager.GetString("Property_CardNr", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_ConnectedMsg() As String
        Get
            Return ResourceManager.GetString("Property_ConnectedMsg", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_NotConnectedMsg() As String
        Get
            Return ResourceManager.GetString("Property_NotConnectedMsg", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_ValidFrom() As String
        Get
            Return ResourceManager.GetString("Property_ValidFrom", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Property_ValidTo() As String
        Get
            Return ResourceManager.GetString("Property_ValidTo", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property PropertyValue_NotSet() As String
        Get
            Return ResourceManager.GetString("PropertyValue_NotSet", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RetrievingAccessPointsConfiguration() As String
        Get
            Return ResourceManager.GetString("RetrievingAccessPointsConfiguration", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property RetrievingDoorConfiguration() As String
        Get
            Return ResourceManager.GetString("RetrievingDoorConfiguration", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorAlarmStateForcedOpen() As String
        Get
            Return ResourceManager.GetString("State_DoorAlarmStateForcedOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorAlarmStateLeftOpen() As String
        Get
            Return ResourceManager.GetString("State_DoorAlarmStateLeftOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorAlarmStateOpenTooLong() As String
        Get
            Return ResourceManager.GetString("State_DoorAlarmStateOpenTooLong", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorControllerConnected() As String
        Get
            Return ResourceManager.GetString("State_DoorControllerConnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorControllerNotConnected() As String
        Get
            Return ResourceManager.GetString("State_DoorControllerNotConnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorLockModeUnknown() As String
        Get
            Return ResourceManager.GetString("State_DoorLockModeUnknown", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorModeLocked() As String
        Get
            Return ResourceManager.GetString("State_DoorModeLocked", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorModeUnlocked() As String
        Get
            Return ResourceManager.GetString("State_DoorModeUnlocked", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorPhysicalStateClosed() As String
        Get
            Return ResourceManager.GetString("State_DoorPhysicalStateClosed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorPhysicalStateOpen() As String
        Get
            Return ResourceManager.GetString("State_DoorPhysicalStateOpen", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_DoorPhysicalStateUnknown() As String
        Get
            Return ResourceManager.GetString("State_DoorPhysicalStateUnknown", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_ServerConnected() As String
        Get
            Return ResourceManager.GetString("State_ServerConnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_ServerConnecting() As String
        Get
            Return ResourceManager.GetString("State_ServerConnecting", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property State_ServerNotConnected() As String
        Get
            Return ResourceManager.GetString("State_ServerNotConnected", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property SystemConfigurationChanged() As String
        Get
            Return ResourceManager.GetString("SystemConfigurationChanged", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Type_AccessPoint() As String
        Get
            Return ResourceManager.GetString("Type_AccessPoint", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Type_Area() As String
        Get
            Return ResourceManager.GetString("Type_Area", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Type_Door() As String
        Get
            Return ResourceManager.GetString("Type_Door", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Type_DoorController() As String
        Get
            Return ResourceManager.GetString("Type_DoorController", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property Type_Server() As String
        Get
            Return ResourceManager.GetString("Type_Server", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property UnableToEstablishConnection() As String
        Get
            Return ResourceManager.GetString("UnableToEstablishConnection", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property UnknownCommand() As String
        Get
            Return ResourceManager.GetString("UnknownCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property UnknownDoor() As String
        Get
            Return ResourceManager.GetString("UnknownDoor", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property UserName() As String
        Get
            Return ResourceManager.GetString("UserName", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property UserNameToolTip() As String
        Get
            Return ResourceManager.GetString("UserNameToolTip", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property WaitingForConnectionToBeEstablished() As String
        Get
            Return ResourceManager.GetString("WaitingForConnectionToBeEstablished", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property WrongPullingPeriodMessage() As String
        Get
            Return ResourceManager.GetString("WrongPullingPeriodMessage", resourceCulture)
        End Get
    End Property
End Class
