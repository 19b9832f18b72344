' Grants a named account access rights on an existing file or folder by merging one explicit entry
' into the object's current DACL through the Windows security API. SetPermissions checks the path,
' maps a SecurityRights value to an access mask, and reads the current DACL with
' GetNamedSecurityInfo. It then builds an EXPLICIT_ACCESS with BuildExplicitAccessWithName, merges
' it with SetEntriesInAcl, and writes the result back with SetNamedSecurityInfo. Finally it frees
' the two API-allocated buffers with LocalFree.
Imports System.Runtime.InteropServices
Public Module SetPerms
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Public Structure TRUSTEE
        Dim pMultipleTrustee As IntPtr ' As Trustee
        Dim MultipleTrusteeOperation As Integer ' As MULTIPLE_TRUSTEE_OPERATION
        Dim TrusteeForm As Integer ' As TRUSTEE_FORM
        Dim TrusteeType As Integer ' As TRUSTEE_TYPE
        Dim ptstrName As String
    End Structure
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)> Public Structure EXPLICIT_ACCESS
        Dim grfAccessPermissions As Integer
        Dim grfAccessMode As Integer
        Dim grfInheritance As Integer
        Dim Trustee As TRUSTEE
    End Structure

    ''' <summary>
    ''' SE_FILE_OBJECT covers both files and directories, so one value serves both branches.
    ''' DACL_SECURITY_INFORMATION limits reading and writing to the DACL, leaving owner, group and
    ''' SACL untouched.
    ''' </summary>
    Private Const SE_FILE_OBJECT As Long = 1
    Private Const DACL_SECURITY_INFORMATION As Long = &H4
    ''' <summary>
    ''' With SET_ACCESS, the new entry replaces the trustee's existing explicit access rather than
    ''' adding to it.
    ''' </summary>
    Private Const SET_ACCESS As Long = 2



    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const READ_CONTROL As Integer = &H20000
    Private Const WRITE_DAC As Integer = &H40000
    Private Const WRITE_OWNER As Integer = &H80000

    Private Const STANDARD_RIGHTS_READ As Integer = &H20000
    Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
    Private Const DELETE As Integer = &H10000
    Private Const DELETE_CHILD As Integer = &H40

    ''' <summary>
    ''' Equals DELETE, READ_CONTROL, WRITE_DAC, WRITE_OWNER and SYNCHRONIZE (summing to
    ''' &amp;H1F0000) plus the low file-specific bits &amp;H1FF.
    ''' </summary>
    Private Const ALL_ACCESS As Integer = &H1F01FF

    Private Const GENERIC_ALL As Integer = &H10000000
    Private Const GENERIC_EXECUTE As Integer = &H20000000
    ''' <summary>
    ''' As an Integer this hex literal is negative (-2147483648), but the bit pattern is what the
    ''' API reads.
    ''' </summary>
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000

    ''' <summary>
    ''' Combined, these make the entry flow down to subfolders and files beneath a folder.
    ''' </summary>
    Private Const CONTAINER_INHERIT_ACE As Integer = &H2
    Private Const OBJECT_INHERIT_ACE As Integer = &H1


    Declare Auto Sub BuildExplicitAccessWithName Lib "AdvAPI32.DLL" Alias _
    "BuildExplicitAccessWithName" (ByRef pExplicitAccess As EXPLICIT_ACCESS, _
    <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pTrusteeName As String, AccessPermissions As Integer, _
    AccessMode As Short, Inheritance As Integer)

    Declare Auto Function SetEntriesInAcl Lib "AdvAPI32.DLL" Alias _
    "SetEntriesInAcl" (cCountOfExplicitEntries As Integer, _
    ByRef pListOfExplicitEntries As EXPLICIT_ACCESS, OldAcl As IntPtr, ByRef NewAcl As IntPtr) As Integer

    Declare Auto Function GetNamedSecurityInfo Lib "AdvAPI32.DLL" Alias _
    "GetNamedSecurityInfo" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pObjectName As String, _
    ObjectType As Integer, SecurityInfo As Integer, ByRef ppsidOwner As IntPtr, _
    ByRef ppsidGroup As IntPtr, ByRef ppDacl As IntPtr, ByRef ppSacl As IntPtr, ByRef ppSecurityDescriptor As IntPtr) As Integer

    Declare Auto Function SetNamedSecurityInfo Lib "AdvAPI32.DLL" Alias _
    "SetNamedSecurityInfo" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef pObjectName As String, ObjectType _
        As Integer, SecurityInfo As Integer, psidOwner As IntPtr, psidGroup As IntPtr, pDacl As IntPtr, pSacl As IntPtr) As Integer

    Declare Function LocalFree Lib "kernel32" (ByVal hMem As IntPtr) As Integer


    ''' <summary>
    ''' Values start at 1, so an unset value of 0 falls to Case Else and throws.
    ''' </summary>
    Public Enum SecurityRights
        Full_Control = 1
        Modify
        Read_and_Execute
        List_Folder_Contents
        Read
        Write
    End Enum

    Public Sub SetPermissions(ByRef strPath As String, ByVal strUserName As String, ByVal rights As SecurityRights)

        Dim blnIsFile As Boolean = True, lngAccessRights As Integer, udtEA As EXPLICIT_ACCESS
        'This section determines whether the path supplied is a file or a folder.
        If Not System.IO.File.Exists(strPath) Then
            ' A path that is neither file nor directory throws before any native call is made.
            If Not System.IO.Directory.Exists(strPath) Then Throw New Exception("File or Directory not found")
            blnIsFile = False
        End If

        'This converts the user supplied enum value to a functional constant
        Select Case rights
            Case SecurityRights.Full_Control
                lngAccessRights = ALL_ACCESS
            Case SecurityRights.Modify
                ' &HFFFFFFFF is -1 as an Integer, so the And leaves the mask unchanged. &H1301BF
                ' is ALL_ACCESS without WRITE_DAC, WRITE_OWNER and DELETE_CHILD (&H1FF - &H1BF =
                ' &H40).
                lngAccessRights = &H1301BF And &HFFFFFFFF
            Case SecurityRights.Read_and_Execute
                lngAccessRights = GENERIC_READ Or GENERIC_EXECUTE
            Case SecurityRights.List_Folder_Contents
                ' Only directories accept this right.
                If Not blnIsFile Then
                    lngAccessRights = GENERIC_EXECUTE
                Else
                    Throw New Exception("Permission argument not applicable to files")
                End If
            Case SecurityRights.Read
                lngAccessRights = GENERIC_READ And &HFFFFFFFF
            Case SecurityRights.Write
                lngAccessRights = GENERIC_WRITE And &HFFFFFFFF
            Case Else
                Throw New Exception("Invalid permission argument")
        End Select

        Dim ppsidOwner As IntPtr = IntPtr.Zero
        Dim ppsidGroup As IntPtr = IntPtr.Zero
        Dim ppSacl As IntPtr = IntPtr.Zero
        Dim ppDacl As IntPtr = IntPtr.Zero, pNewDacl As IntPtr = IntPtr.Zero
        Dim ppSecurityDescriptor As IntPtr = IntPtr.Zero
        Dim err As Integer
        'Get the current DACL returns zero on success
        err = GetNamedSecurityInfo(strPath, SE_FILE_OBJECT, DACL_SECURITY_INFORMATION, ppsidOwner, ppsidGroup, ppDacl, ppSacl, ppSecurityDescriptor)
        ' A nonzero result is a Win32 error code, and Win32Exception supplies its system message.
        If err <> 0 Then
            Dim win32Exception As New ComponentModel.Win32Exception(err)
            Throw New Exception(win32Exception.Message)
        End If

        ' Fills udtEA from the account name, mask, mode and inheritance flags.
        BuildExplicitAccessWithName(udtEA, strUserName, lngAccessRights, SET_ACCESS, CONTAINER_INHERIT_ACE Or OBJECT_INHERIT_ACE)

        'Now if that succeeded...
        err = SetEntriesInAcl(1, udtEA, ppDacl, pNewDacl)
        If err <> 0 Then
            Dim win32Exception As New ComponentModel.Win32Exception(err)
            Throw New Exception(win32Exception.Message)
        End If

        'Then try to associate the dacl with the object.
        err = SetNamedSecurityInfo(strPath, SE_FILE_OBJECT, DACL_SECURITY_INFORMATION, IntPtr.Zero, IntPtr.Zero, pNewDacl, IntPtr.Zero)
        If err <> 0 Then
            Dim win32Exception As New ComponentModel.Win32Exception(err)
            Throw New Exception(win32Exception.Message)
        End If

        'clean up
        LocalFree(pNewDacl)
        LocalFree(ppSecurityDescriptor)

    End Sub
End Module
