''' <summary>
''' One battery device, found through SetupAPI and read with the battery driver's IOCTLs.
''' </summary>
Public Class Battery

    ''' <summary>
    ''' ReadRawValues combines these two flags so that only devices currently present are listed,
    ''' and they come back as device interfaces whose detail data holds a path that CreateFile can
    ''' open.
    ''' </summary>
    Private Const DIGCF_PRESENT As Integer = &H2
    Private Const DIGCF_DEVICEINTERFACE As Integer = &H10
    Private Const GENERIC_READ As Integer = &H80000000
    ''' <summary>
    ''' The share mode is read plus write, so other processes can keep the battery device open for
    ''' both while this handle is held.
    ''' </summary>
    Private Const FILE_SHARE_READ_WRITE As Integer = &H3
    Private Const OPEN_EXISTING As Integer = 3
    Private Const IOCTL_BATTERY_QUERY_TAG As Integer = &H294040
    Private Const IOCTL_BATTERY_QUERY_INFORMATION As Integer = &H294044
    Private Const IOCTL_BATTERY_QUERY_STATUS As Integer = &H29404C
    ''' <summary>
    ''' These are levels of the query-information input. Level 0 returns the 36-byte block that
    ''' ReadRawValues slices by offset; level 4 returns the device name as UTF-16.
    ''' </summary>
    Private Const BatteryInformation As Integer = 0
    Private Const BatteryDeviceName As Integer = 4

    Private Shared ReadOnly GUID_DEVCLASS_BATTERY As New Guid("72631E54-78A4-11D0-BCF7-00AA00B7B32A")
    Private Shared ReadOnly INVALID_HANDLE_VALUE As New IntPtr(-1)

    ''' <summary>
    ''' The sequential layout must match the native struct, because cbSize is set from
    ''' Marshal.SizeOf of this type before enumeration.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Private Structure SP_DEVICE_INTERFACE_DATA
        Public cbSize As Integer
        Public InterfaceClassGuid As Guid
        Public Flags As Integer
        Public Reserved As IntPtr
    End Structure

    Private Declare Unicode Function SetupDiGetClassDevs Lib "setupapi" Alias "SetupDiGetClassDevsW" (ByRef ClassGuid As Guid, ByVal Enumerator As IntPtr, ByVal hwndParent As IntPtr, ByVal Flags As Integer) As IntPtr
    Private Declare Unicode Function SetupDiEnumDeviceInterfaces Lib "setupapi" (ByVal DeviceInfoSet As IntPtr, ByVal DeviceInfoData As IntPtr, ByRef InterfaceClassGuid As Guid, ByVal MemberIndex As Integer, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA) As Boolean
    Private Declare Unicode Function SetupDiGetDeviceInterfaceDetail Lib "setupapi" Alias "SetupDiGetDeviceInterfaceDetailW" (ByVal DeviceInfoSet As IntPtr, ByRef DeviceInterfaceData As SP_DEVICE_INTERFACE_DATA, ByVal DeviceInterfaceDetailData As IntPtr, ByVal DeviceInterfaceDetailDataSize As Integer, ByRef RequiredSize As Integer, ByVal DeviceInfoData As IntPtr) As Boolean
    Private Declare Unicode Function SetupDiDestroyDeviceInfoList Lib "setupapi" (ByVal DeviceInfoSet As IntPtr) As Boolean
    Private Declare Unicode Function CreateFile Lib "kernel32" Alias "CreateFileW" (<MarshalAs(UnmanagedType.LPWStr)> ByVal FileName As String, ByVal DesiredAccess As Integer, ByVal ShareMode As Integer, ByVal SecurityAttributes As IntPtr, ByVal CreationDisposition As Integer, ByVal FlagsAndAttributes As Integer, ByVal TemplateFile As IntPtr) As IntPtr
    ''' <summary>
    ''' InBuffer is marshalled as an Int32 array, so Query passes its length in bytes as the element
    ''' count times 4; the driver writes its reply into OutBuffer in place.
    ''' </summary>
    Private Declare Unicode Function DeviceIoControl Lib "kernel32" (ByVal Device As IntPtr, ByVal IoControlCode As Integer, ByVal InBuffer As Integer(), ByVal InBufferSize As Integer, <Out()> ByVal OutBuffer As Byte(), ByVal OutBufferSize As Integer, ByRef BytesReturned As Integer, ByVal Overlapped As IntPtr) As Boolean
    Private Declare Unicode Function CloseHandle Lib "kernel32" (ByVal Handle As IntPtr) As Boolean

    Public ReadOnly DevicePath As String
    Public ReadOnly DeviceName As String

    ''' <summary>
    ''' Only GetBatteries creates instances. The handle opened here is used only to read the name
    ''' and is closed in Finally, so every later read opens the device and fetches the tag again.
    ''' </summary>
    Private Sub New(ByVal devicePath As String)
        Me.DevicePath = devicePath
        Dim tag As Integer
        Dim handle As IntPtr = Open(tag)
        Try
            Me.DeviceName = QueryDeviceName(handle, tag)
        Finally
            CloseHandle(handle)
        End Try
    End Sub

    ''' <summary>
    ''' The batteries present, in the order SetupAPI lists their interfaces.
    ''' </summary>
    Public Shared Function GetBatteries() As List(Of Battery)
        Dim batteries As New List(Of Battery)
        Dim devInfo As IntPtr = SetupDiGetClassDevs(GUID_DEVCLASS_BATTERY, IntPtr.Zero, IntPtr.Zero, DIGCF_PRESENT Or DIGCF_DEVICEINTERFACE)
        If devInfo = INVALID_HANDLE_VALUE Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
        Try
            Dim interfaceData As New SP_DEVICE_INTERFACE_DATA
            interfaceData.cbSize = Marshal.SizeOf(interfaceData)
            Dim index As Integer = 0
            ' Indexes 0, 1, 2… are tried in order until enumeration returns False; with no battery
            ' interface the loop never runs and an empty list comes back.
            While SetupDiEnumDeviceInterfaces(devInfo, IntPtr.Zero, GUID_DEVCLASS_BATTERY, index, interfaceData)
                Dim size As Integer
                ' This first call passes no buffer and only fills size with the required byte
                ' count; it returns False by design, so its result is ignored.
                SetupDiGetDeviceInterfaceDetail(devInfo, interfaceData, IntPtr.Zero, 0, size, IntPtr.Zero)
                Dim detail As IntPtr = Marshal.AllocHGlobal(size)
                Try
                    ' cbSize of SP_DEVICE_INTERFACE_DETAIL_DATA_W: a DWORD and one WCHAR, packed on x86.
                    Marshal.WriteInt32(detail, If(IntPtr.Size = 8, 8, 6))
                    If Not SetupDiGetDeviceInterfaceDetail(devInfo, interfaceData, detail, size, size, IntPtr.Zero) Then
                        Throw New Win32Exception(Marshal.GetLastWin32Error())
                    End If
                    ' The path begins right after the 4-byte cbSize field. Constructing the
                    ' Battery opens the device, so a failure there propagates and the list built
                    ' so far is dropped.
                    batteries.Add(New Battery(Marshal.PtrToStringUni(IntPtr.Add(detail, 4))))
                Finally
                    Marshal.FreeHGlobal(detail)
                End Try
                index += 1
            End While
        Finally
            ' The device information list is destroyed even when a detail call or a constructor
            ' throws.
            SetupDiDestroyDeviceInfoList(devInfo)
        End Try
        Return batteries
    End Function

    ''' <summary>
    ''' The device name, BATTERY_INFORMATION and BATTERY_STATUS as the driver returns them, one
    ''' field a line, aligned for a fixed-width font.
    ''' </summary>
    Public Function ReadRawValues() As String
        Dim tag As Integer
        Dim handle As IntPtr = Open(tag)
        Try
            ' The input is tag, level and a zero third field (12 bytes). The output size 36 covers
            ' BATTERY_INFORMATION up to CycleCount.
            Dim info As Byte() = Query(handle, IOCTL_BATTERY_QUERY_INFORMATION, New Integer() {tag, BatteryInformation, 0}, 36)
            ' The tag is followed by four zero fields, and a zero wait timeout makes the driver
            ' report the status at once. The 16 bytes hold PowerState, Capacity, Voltage and Rate.
            Dim status As Byte() = Query(handle, IOCTL_BATTERY_QUERY_STATUS, New Integer() {tag, 0, 0, 0, 0}, 16)
            Dim text As New StringBuilder
            ' Each line is the name padded to 20 characters, ": ", the value and CRLF, so even the
            ' last field ends with a line break.
            Dim add = Sub(name As String, value As Object) text.Append(name.PadRight(20) & ": " & value.ToString() & vbCrLf)
            add("DeviceName", QueryDeviceName(handle, tag))
            ' Query trims each reply to the bytes actually returned, so a shorter reply makes
            ' these reads throw instead of reading zeros.
            add("Capabilities", BitConverter.ToUInt32(info, 0))
            ' Technology is the single byte at offset 4. Offsets 5 to 7 are not read, and
            ' Chemistry starts at 8.
            add("Technology", info(4))
            ' Chemistry is exactly four ASCII bytes with no terminator, for example "PbAc".
            add("Chemistry", Encoding.ASCII.GetString(info, 8, 4))
            add("DesignedCapacity", BitConverter.ToUInt32(info, 12))
            add("FullChargedCapacity", BitConverter.ToUInt32(info, 16))
            add("DefaultAlert1", BitConverter.ToUInt32(info, 20))
            add("DefaultAlert2", BitConverter.ToUInt32(info, 24))
            add("CriticalBias", BitConverter.ToUInt32(info, 28))
            add("CycleCount", BitConverter.ToUInt32(info, 32))
            add("PowerState", BitConverter.ToUInt32(status, 0))
            add("Capacity", BitConverter.ToUInt32(status, 4))
            add("Voltage", BitConverter.ToUInt32(status, 8))
            ' Rate is the one signed field, so a discharge rate such as -10520 prints with its
            ' sign.
            add("Rate", BitConverter.ToInt32(status, 12))
            Return text.ToString()
        Finally
            CloseHandle(handle)
        End Try
    End Function

    ''' <summary>
    ''' The combo box in frmMain shows items through ToString, so each battery appears by its device
    ''' name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return DeviceName
    End Function

    ' Opens the device and asks for the tag of the battery in it.
    Private Function Open(ByRef tag As Integer) As IntPtr
        ' If the device has gone, this fails; for example, the error code 2 that the tests expect
        ' surfaces here as a Win32Exception.
        Dim handle As IntPtr = CreateFile(DevicePath, GENERIC_READ, FILE_SHARE_READ_WRITE, IntPtr.Zero, OPEN_EXISTING, 0, IntPtr.Zero)
        If handle = INVALID_HANDLE_VALUE Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
        Try
            ' The single zero input is the wait timeout, so the tag is returned at once, or the
            ' call fails when no battery is in the slot.
            tag = BitConverter.ToInt32(Query(handle, IOCTL_BATTERY_QUERY_TAG, New Integer() {0}, 4), 0)
        Catch
            CloseHandle(handle)
            Throw
        End Try
        Return handle
    End Function

    Private Shared Function QueryDeviceName(ByVal handle As IntPtr, ByVal tag As Integer) As String
        ' The buffer allows up to 512 bytes. Because Query trims the reply to the returned length,
        ' only the terminating NULs remain to be trimmed.
        Return Encoding.Unicode.GetString(Query(handle, IOCTL_BATTERY_QUERY_INFORMATION, New Integer() {tag, BatteryDeviceName, 0}, 512)).TrimEnd(ChrW(0))
    End Function

    ' Sends one IOCTL and returns the bytes the driver wrote.
    Private Shared Function Query(ByVal handle As IntPtr, ByVal code As Integer, ByVal input As Integer(), ByVal outSize As Integer) As Byte()
        Dim output(outSize - 1) As Byte
        Dim returned As Integer
        ' The input size is 4 bytes per Int32; for example, the three-field information query
        ' sends 12 bytes.
        If Not DeviceIoControl(handle, code, input, input.Length * 4, output, outSize, returned, IntPtr.Zero) Then
            Throw New Win32Exception(Marshal.GetLastWin32Error())
        End If
        ' The array shrinks to the returned count; a reply of 0 bytes leaves it empty.
        ReDim Preserve output(returned - 1)
        Return output
    End Function
End Class
