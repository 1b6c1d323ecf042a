' Reads the battery charge as a percentage through GetSystemPowerStatusEx.
Imports System.Runtime.InteropServices

Module Power

    Public Declare Function GetSystemPowerStatusEx Lib "Coredll" (ByRef PSYSTEM_POWER_STATUS_EX As SYSTEM_POWER_STATUS_EX, ByVal fUpdate As Boolean) As Boolean
    ''' <summary>
    ''' Field order and sizes follow the native structure, so the reserved bytes must stay for the
    ''' Int32 fields to line up.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure SYSTEM_POWER_STATUS_EX
        Public ACLineStatus As Byte
        Public BatteryFlag As Byte
        Public BatteryLifePercent As Byte
        Public Reserved1 As Byte
        Public BatteryLifeTime As Int32
        Public BatteryFullLifeTime As Int32
        Public Reserved2 As Byte
        Public BackupBatteryFlag As Byte
        Public BackupBatteryLifePercent As Byte
        Public Reserved3 As Byte
        Public BackupBatteryLifeTime As Int32
        Public BackupBatteryFullLifeTime As Int32
    End Structure 'SYSTEM_POWER_STATUS_EX
    'Returns the current power level
    Public Function GetPower(Optional ByVal refresh As Boolean = False) As Integer
        Dim retValue As Integer
        Dim PSSEX As SYSTEM_POWER_STATUS_EX
        If GetSystemPowerStatusEx(PSSEX, refresh) Then
            ' Values above 100, such as the 255 reported for an unknown level, are capped at 100;
            ' a failed call returns 0.
            If PSSEX.BatteryLifePercent > 100 Then Return 100
            Return PSSEX.BatteryLifePercent
        End If
        Return retValue
    End Function
End Module
