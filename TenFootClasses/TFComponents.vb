' Contains a designer-style component that owns a nested component for handling input from a
' remote control. Initialize must be called first, with a window handle, so that raw input from
' two HID usage page and usage pairs is delivered to that window. The host window then passes each
' message type and LParam to WndProcHandler. WndProcHandler reads a code from either a
' WM_APPCOMMAND or a WM_INPUT message and maps it through two ProgramSettings lookups. The result
' either sends keystrokes or raises ButtonPressed, and each received code can optionally be logged
' to a file in the user's documents folder.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices, System.ComponentModel


Public Class TFComponents
    Inherits Global.System.ComponentModel.Component

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Chaining to the parameterless constructor runs InitializeComponent before the instance
        ' joins the container, and a Nothing container is simply skipped.
        MyClass.New()

        If (container IsNot Nothing) Then
            container.Add(Me)
        End If
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block lets the base class dispose even when disposing the inner container
        ' throws.
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Class MCERemote
        Inherits Global.System.ComponentModel.Component

        <StructLayout(LayoutKind.Sequential)> _
        Private Structure RAWINPUTDEVICE
            <MarshalAs(UnmanagedType.U2)> _
            Public usUsagePage As Short
            <MarshalAs(UnmanagedType.U2)> _
            Public usUsage As Short
            <MarshalAs(UnmanagedType.U4)> _
            Public dwFlags As Integer
            Public hwndTarget As IntPtr
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Private Structure RAWINPUTHEADER
            <MarshalAs(UnmanagedType.U4)> _
            Public dwType As Integer
            <MarshalAs(UnmanagedType.U4)> _
            Public dwSize As Integer
            Public hDevice As IntPtr
            <MarshalAs(UnmanagedType.U4)> _
            Public wParam As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Private Structure RAWHID
            Public dwSizeHid As Integer
            Public dwCount As Integer
        End Structure

        <StructLayout(LayoutKind.Sequential)> _
        Private Structure RAWINPUT
            Public header As RAWINPUTHEADER
            Public hid As RAWHID
        End Structure

        <DllImport("user32.dll", EntryPoint:="RegisterRawInputDevices", SetLastError:=True)> _
        Private Shared Function RegisterRawInputDevices(ByVal RIDs() As RAWINPUTDEVICE, ByVal uiNumDevices As Int32, ByVal cbSize As Int32) As Boolean
        End Function

        <DllImport("user32.dll")> _
        Private Shared Function GetRawInputData(ByVal hRawInput As IntPtr, ByVal uiCommand As Int32, ByVal pData As IntPtr, ByRef pcbSize As Int32, ByVal cbSizeHeader As Int32) As Int32
        End Function

        Private Const WM_KEYDOWN As Integer = &H100
        Private Const WM_APPCOMMAND As Integer = &H319
        Private Const WM_INPUT As Integer = &HFF
        Private Const RID_INPUT As Int32 = &H10000003
        Private Const RIM_TYPEMOUSE As Int32 = &H0
        Private Const RIM_TYPEKEYBOARD As Int32 = &H1
        Private Const RIM_TYPEHID As Int32 = &H2

        ''' <summary>
        ''' Adding the instance to the given container means disposing that container also disposes
        ''' this remote handler.
        ''' </summary>
        Public Sub New(ByVal Container As IContainer)
            MyClass.New()
            Container.Add(Me)
        End Sub

        Public Sub New()
            MyBase.New()

            'This call is required by the Component Designer.
            InitializeComponent()
        End Sub

        'Component overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            ' AndAlso short-circuits, so the container is only touched when it exists and managed
            ' disposal was requested.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Component Designer
        Private components As IContainer

        'NOTE: The following procedure is required by the Component Designer
        'It can be modified using the Component Designer.
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            components = New Container()
        End Sub

        ''' <summary>
        ''' Raised with the whole action string whenever the mapped action is not a "Send" keystroke
        ''' action.
        ''' </summary>
        Public Event ButtonPressed(ByVal keysToSend As String)

        Public Sub Initialize(ByVal hWnd As IntPtr, Optional ByVal Flags As Integer = 0)

            ' VB array bounds are inclusive, so Rid(1) holds two entries, indices 0 and 1.
            Dim Rid(1) As RAWINPUTDEVICE

            ' Convert.ToInt16 with base 16 accepts "FFBC" as a negative two's-complement Short,
            ' and the U2 marshalling passes the same 16 bits on unchanged.
            Rid(0).usUsagePage = Convert.ToInt16("FFBC", 16)
            Rid(0).usUsage = Convert.ToInt16("88", 16)
            Rid(0).dwFlags = Flags
            Rid(0).hwndTarget = hWnd

            Rid(1).usUsagePage = Convert.ToInt16("C", 16)
            Rid(1).usUsage = Convert.ToInt16("1", 16)
            Rid(1).dwFlags = Flags
            Rid(1).hwndTarget = hWnd

            ' The size argument is the size of one element, not of the whole array; because
            ' SetLastError is on, GetLastWin32Error reports why the registration failed.
            If Not RegisterRawInputDevices(Rid, Rid.Length, Marshal.SizeOf(Rid(0))) Then
                Dim errval As Int32 = Marshal.GetLastWin32Error()
                Throw New Exception("Error code: " & errval.ToString() & " received from RegisterRawInputDevices in class MCERemote")
            End If

        End Sub

        ''' <summary>
        ''' Returns True only when a message produced a mapped, non-empty action; every other case
        ''' returns False so the caller can handle the message itself.
        ''' </summary>
        Public Function WndProcHandler(ByVal MessageType As Integer, _
                                        ByVal LParam As IntPtr, _
                                        ByVal TFBSettings As ProgramSettings, _
                                        Optional ByVal FileNameSetting As String = "") As Boolean

            Select Case MessageType
                Case WM_APPCOMMAND
                    LogActionFromMCERemote("Received WM_APPCOMMAND: " & LParam.ToString() & " in class MCERemote", FileNameSetting, TFBSettings)

                    ' The key is "C" followed by the decimal LParam; for example, LParam 5 looks
                    ' up "C5". That gives a command name, which a second lookup in "actionToTake"
                    ' turns into an action.
                    Dim remoteCommand As String = TFBSettings.LookupValue("remoteCommandButtons", "C" & LParam.ToString)

                    If remoteCommand <> "" Then
                        Dim actionToTake As String = TFBSettings.LookupValue("actionToTake", remoteCommand)
                        If actionToTake <> "" Then
                            TakeAction(actionToTake)

                            Return True
                        End If
                    End If
                Case WM_INPUT
                    Dim iSize As Integer

                    ' This first call passes a null buffer and only fills iSize with the number of
                    ' bytes the second call will need.
                    Call GetRawInputData(LParam, RID_INPUT, IntPtr.Zero, iSize, Marshal.SizeOf(GetType(RAWINPUTHEADER)))

                    Dim pData As IntPtr
                    Dim inputData As RAWINPUT

                    Try
                        ' The buffer is freed in Finally; pData stays Zero if allocation throws,
                        ' which the Zero check below relies on.
                        pData = Marshal.AllocHGlobal(iSize)
                        Call GetRawInputData(LParam, RID_INPUT, pData, iSize, Marshal.SizeOf(GetType(RAWINPUTHEADER)))

                        ' Only the header and the HID size and count are mapped into the
                        ' structure; the report bytes follow it in the same buffer.
                        inputData = DirectCast(Marshal.PtrToStructure(pData, GetType(RAWINPUT)), RAWINPUT)

                        If inputData.header.dwType = RIM_TYPEHID Then
                            Dim rawBuffer(inputData.hid.dwSizeHid - 1) As Byte
                            Dim pRawData As IntPtr
                            ' The report bytes are located by adding the structure's marshalled
                            ' size to the buffer address, and dwSizeHid bytes (one report) are
                            ' copied from there.
                            Dim iOffset As Long = pData.ToInt64() + Marshal.SizeOf(GetType(RAWINPUT))

                            pRawData = New IntPtr(iOffset)
                            Marshal.Copy(pRawData, rawBuffer, 0, inputData.hid.dwSizeHid)

                            ' The second byte of the report is treated as the button code, so
                            ' reports must hold at least two bytes for this index to succeed.
                            LogActionFromMCERemote("Received WM_INPUT: " & CStr(rawBuffer(1)) & " in class MCERemote", FileNameSetting, TFBSettings)

                            ' A byte of 13, for example, is looked up as "C13" in the
                            ' "remoteCommandRaw" section, separate from the WM_APPCOMMAND
                            ' mappings.
                            Dim remoteCommand As String = TFBSettings.LookupValue("remoteCommandRaw", "C" & CStr(rawBuffer(1)))

                            If remoteCommand <> "" Then
                                Dim actionToTake As String = TFBSettings.LookupValue("actionToTake", remoteCommand)
                                If actionToTake <> "" Then
                                    TakeAction(actionToTake)

                                    Return True
                                End If
                            End If
                        End If
                    Finally
                        If Not pData.Equals(IntPtr.Zero) Then
                            Marshal.FreeHGlobal(pData)
                        End If
                    End Try
            End Select

            Return False
        End Function

        Private Sub TakeAction(ByVal ActionToTake As String)
            ' "SendABC" sends the keystrokes "ABC", while a bare "Send" is exactly four characters
            ' long and so goes to the event instead.
            If ActionToTake.StartsWith("Send") AndAlso ActionToTake.Length > 4 Then
                My.Computer.Keyboard.SendKeys(ActionToTake.Substring(4))
            Else
                RaiseEvent ButtonPressed(ActionToTake)
            End If
        End Sub


        Public Sub LogActionFromMCERemote(ByVal LogText As String, _
                                            ByVal FileNameSetting As String, _
                                            ByVal TFBSettings As ProgramSettings)
            If FileNameSetting <> "" Then
                ' The timestamp is taken before the settings lookup and the file open, so it
                ' reflects when the message was handled.
                Dim TimeNow As Date = Now

                ' FileNameSetting names a setting rather than a file; that setting's value is the
                ' log file name, and an empty value turns logging off.
                Dim LogFile = TFBSettings.GetStringSetting(FileNameSetting, "")
                If LogFile <> "" Then
                    ' FileMode.Append creates the file if it is missing and otherwise writes after
                    ' the existing content.
                    Dim LogStream As New IO.FileStream( _
                        Environment.GetFolderPath(Environment.SpecialFolder.Personal) & "\" & LogFile, _
                        IO.FileMode.Append)
                    Dim FileWriter As New IO.StreamWriter(LogStream, System.Text.Encoding.ASCII)

                    ' Lines look like "3 March 2021 02:15: Received ...", using a 12-hour clock
                    ' with no AM or PM marker.
                    FileWriter.WriteLine("{0}: {1}", TimeNow.ToString("d MMMM yyyy hh:mm"), LogText)

                    ' Closing the writer also closes the underlying FileStream.
                    FileWriter.Close()
                End If
            End If

        End Sub
    End Class

End Class
