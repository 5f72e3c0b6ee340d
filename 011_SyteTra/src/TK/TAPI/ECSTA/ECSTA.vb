' Declares entry points into tapi32.dll for device-specific requests, and the fixed-layout
' structures passed to them by reference. lineDevSpecificFeature sends an AGENTSTATEREQUEST21
' block as a feature request. lineDevSpecific and its two aliases call the same export with a
' DEVSPECIFIC20D, a raw char buffer or the short DEVSPECIFIC record. Callers fill a structure and
' pass its marshalled size as dwSize. Any answer is read back from that same structure, since each
' is passed ByRef. The enums supply the codes stored in each structure's first field.
Namespace TK.TAPI.ECSTA
    Public Module ECSTA

        ''' <summary>
        ''' The record is passed ByRef, so the library reads it and can write it in place; dwSize
        ''' should be the unmanaged size of AGENTSTATEREQUEST21, for example from Marshal.SizeOf.
        ''' </summary>
        Public Declare Function lineDevSpecificFeature Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwFeature As FEATURE, ByRef lpParams As AGENTSTATEREQUEST21, ByVal dwSize As Integer) As Integer

        Public Declare Function lineDevSpecific Lib "tapi32.dll" (ByVal hLineApp As Integer, ByVal dwAddressID As Integer, ByVal hCall As Integer, ByRef lpParams As DEVSPECIFIC20D, ByVal dwSize As Integer) As Integer
        ''' <summary>
        ''' The Alias binds this to the same lineDevSpecific export, and only the marshalled
        ''' parameter type differs: here it is a flat array of DEVSPECIFIC20DTest_MAXBUFFER chars
        ''' that the caller has to split into fields itself.
        ''' </summary>
        Public Declare Function lineDevSpecificTest Lib "tapi32.dll" Alias "lineDevSpecific" (ByVal hLineApp As Integer, ByVal dwAddressID As Integer, ByVal hCall As Integer, ByRef lpParams As DEVSPECIFIC20DTest, ByVal dwSize As Integer) As Integer
        ''' <summary>
        ''' Same export again, with the smallest record: an agent state followed by one 32-char
        ''' number.
        ''' </summary>
        Public Declare Function lineDevSpecificSmall Lib "tapi32.dll" Alias "lineDevSpecific" (ByVal hLineApp As Integer, ByVal dwAddressID As Integer, ByVal hCall As Integer, ByRef lpParams As DEVSPECIFIC, ByVal dwSize As Integer) As Integer

        Public Enum FEATURE
            AGENTSTATEREQUEST = 1
        End Enum

        Public Enum EXTENSIONS
            ''' <summary>
            ''' Four 32-bit words kept together as one sequence; a hex literal with the top bit set,
            ''' such as EXTID2, becomes a negative Integer with the same bit pattern.
            ''' </summary>
            EXTID0 = &H1787F890
            EXTID1 = &H2BEA11D4
            EXTID2 = &H9EE500E0
            EXTID3 = &H292539C9
        End Enum

        Public Enum AGENTSTATE
            agentStateNoAgent = 0
            agentStateNotReady = 1
            agentStateReady = 2
            agentStateBusy = 3
            agentStateWorkingAfterCall = 4
        End Enum

        Public Structure AGENTSTATEREQUEST
            Dim dwAgentStateRequest As Integer
            ''' <summary>
            ''' ByValArray with SizeConst 32 places exactly 32 chars inline in the marshalled
            ''' layout, so the array should hold 32 elements before the structure is marshalled;
            ''' VBFixedString(32) gives the same fixed width for VB file I/O.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim AgentID() As Char
        End Structure


        Public Enum AGENTSTATE_REQUEST
            ''' <summary>
            ''' Request codes start at LogIn = 0 and are shifted by one from AGENTSTATE: Ready is 3
            ''' here but agentStateReady is 2, so a value cannot simply be cast from one enum to the
            ''' other.
            ''' </summary>
            LogIn = 0
            LogOut = 1
            NotReady = 2
            Ready = 3
            Busy = 4
            WorkingAfterCall = 5
        End Enum

        Public Structure AGENTSTATEREQUEST21
            ''' <summary>
            ''' The enum is Integer-based, so this field fills the same 4-byte slot as the plain
            ''' Integer in AGENTSTATEREQUEST.
            ''' </summary>
            Dim dwAgentStateRequest As AGENTSTATE_REQUEST
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim AgentNumber() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim GroupNumber() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim Password() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim ProACDDeviceNumber() As Char
            ''' <summary>
            ''' Sits after the four fixed char blocks, so its offset holds only while each block
            ''' keeps exactly 32 elements.
            ''' </summary>
            Dim dwAgentStateDetail As Integer
        End Structure

        Public Structure DEVSPECIFIC
            Dim dwAgentState As AGENTSTATE
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim AgentNumber() As Char

        End Structure

        Public Structure DEVSPECIFIC20D

            ''' <summary>
            ''' Field order is the wire layout: dwFlags and dwAgentStateDetails lie between
            ''' LastCallCode and ProACDDeviceNumber, and reordering any field moves every later
            ''' offset the library writes to.
            ''' </summary>
            Dim dwAgentState As AGENTSTATE
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim AgentNumber() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim GroupNumber() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim Password() As Char
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim LastCallCode() As Char
            Dim dwFlags As Integer
            Dim dwAgentStateDetails As Integer
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim ProACDDeviceNumber() As Char

            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=32), VBFixedString(32)> Dim LogOnName() As Char
        End Structure

        Public Structure DEVSPECIFIC20DTest

            ''' <summary>
            ''' SizeConst can use DEVSPECIFIC20DTest_MAXBUFFER because it is a compile-time constant
            ''' of this module; the whole record is then seen as one run of plain chars.
            ''' </summary>
            <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=DEVSPECIFIC20DTest_MAXBUFFER), VBFixedString(DEVSPECIFIC20DTest_MAXBUFFER)> Dim Buffer() As Char
        End Structure

        ''' <summary>
        ''' The length of DEVSPECIFIC20DTest.Buffer.
        ''' </summary>
        Public Const DEVSPECIFIC20DTest_MAXBUFFER As Short = 204


        Public Const DEVSPECIFIC20DTest_HEADERLENGTH As Short = 0

    End Module
End Namespace
