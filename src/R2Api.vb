Namespace EvvoVan
''' <summary>
''' The accounting system's native API, loaded at run time through kernel32. Every member calls
''' one export of the host. Table, field and period members throw an Exception with the host's
''' error text when the host reports a failure (a zero result).
''' </summary>
Public Class R2Api
    Implements IDisposable

    ''' <summary>
    ''' These Win32 imports load the library once in the constructor, look up each export by name on
    ''' every call, and free the library in Dispose.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32" (ByVal dllToLoad As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, ByVal procedureName As String) As IntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hModule As IntPtr) As Boolean

    ''' <summary>
    ''' The delegate shapes for the host's exports. Export binds them with
    ''' GetDelegateForFunctionPointer, so each parameter list must match its export exactly. FnText
    ''' returns a pointer to text, not a managed string.
    ''' </summary>
    Private Delegate Function FnNone() As Integer
    Private Delegate Function FnText() As IntPtr
    Private Delegate Function FnLogin(aModule As Integer, aFirma As String, aUser As String, aPassword As String, aHandle As IntPtr, aMsg As Integer) As Integer
    Private Delegate Function FnFile(aFileName As String) As Integer
    Private Delegate Function FnOpen(aName As String, aReadOnly As Boolean, aFilter As String, aSort As String) As Integer
    Private Delegate Function FnTable(aTable As Integer) As Integer
    ''' <summary>
    ''' The values arrive as an array of strings, with aCount carrying its length.
    ''' </summary>
    Private Delegate Function FnLocate(aTable As Integer, aFields As String, aValues As String(), aCount As Integer, aCaseInsensitive As Boolean) As Integer
    Private Delegate Function FnSetString(aTable As Integer, aField As String, aValue As String) As Integer
    Private Delegate Function FnSetInteger(aTable As Integer, aField As String, aValue As Integer) As Integer
    Private Delegate Function FnSetFloat(aTable As Integer, aField As String, aValue As Double) As Integer
    Private Delegate Function FnLookup(aTable As Integer, aField As String, aLookupTable As Integer, aLookupField As String, aValue As String) As Integer
    ''' <summary>
    ''' Both dates cross as OLE Automation doubles, which the caller produces with ToOADate.
    ''' </summary>
    Private Delegate Function FnDates(aDateFrom As Double, aDateTo As Double, aYear As Integer, aMonth As Integer) As Integer

    ''' <summary>
    ''' The module handle. Dispose sets it back to zero, and the guard there then makes any later
    ''' Dispose return at once.
    ''' </summary>
    Private fLibrary As IntPtr
    ''' <summary>
    ''' The window handle and message id are kept only to pass along on every ApiLoginUser call.
    ''' </summary>
    Private ReadOnly fHandle As IntPtr
    Private ReadOnly fMsg As Integer

    ''' <summary>
    ''' The window handle and message are handed to the host at login; the host posts that message
    ''' to ask the program to log out.
    ''' </summary>
    Public Sub New(aDllName As String, aHandle As IntPtr, aMsg As Integer)
        ' A zero handle means the load failed. The constructor then throws, so no half-built
        ' object is left to dispose.
        fLibrary = LoadLibrary(aDllName)
        If fLibrary = IntPtr.Zero Then Throw New Exception("Nie można załadować biblioteki " & aDllName)
        fHandle = aHandle
        fMsg = aMsg
    End Sub

    ''' <summary>
    ''' Resolves the export by name on every call and wraps the pointer in a delegate of type T.
    ''' Nothing is cached between calls.
    ''' </summary>
    Private Function Export(Of T)(aName As String) As T
        Return Marshal.GetDelegateForFunctionPointer(Of T)(GetProcAddress(fLibrary, aName))
    End Function

    ''' <summary>
    ''' Zero is the host's failure value. The exception text comes from ApiGetLastError, so it
    ''' reflects the host's most recent error.
    ''' </summary>
    Private Sub Check(aResult As Integer)
        If aResult = 0 Then Throw New Exception(GetLastError())
    End Sub

    ''' <summary>Returns the host's result as it is: above zero is success.</summary>
    Public Function LoginUser(aModule As Integer, aFirma As String, aUser As String, aPassword As String) As Integer
        ' Skips Check, so a refused login comes back as a value rather than an exception. fHandle
        ' and fMsg go along so the host knows which window to post its logout message to.
        Return Export(Of FnLogin)("ApiLoginUser")(aModule, aFirma, aUser, aPassword, fHandle, fMsg)
    End Function

    Public Function GetLastError() As String
        ' Copies the host's ANSI text from the returned pointer into a managed string.
        Return Marshal.PtrToStringAnsi(Export(Of FnText)("ApiGetLastError")())
    End Function

    Public Function OpenTable(aName As String, aReadOnly As Boolean) As Integer
        ' Passes empty filter and sort strings, which opens the table with neither.
        Return OpenTableEx(aName, aReadOnly, "", "")
    End Function

    Public Function OpenTableEx(aName As String, aReadOnly As Boolean, aFilter As String, aSort As String) As Integer
        ' The result is both status and handle. Zero fails Check; any other value is the handle
        ' the other table members take as aTable.
        Dim h As Integer = Export(Of FnOpen)("ApiTableOpen")(aName, aReadOnly, aFilter, aSort)
        Check(h)
        Return h
    End Function

    Public Sub TableClose(aTable As Integer)
        ' Releases a handle from OpenTableEx. Driver.Found calls this in a Finally block, so the
        ' table is closed even when the locate fails.
        Check(Export(Of FnTable)("ApiTableClose")(aTable))
    End Sub

    Public Sub TableInsert(aTable As Integer)
        Check(Export(Of FnTable)("ApiTableInsert")(aTable))
    End Sub

    Public Sub TableEdit(aTable As Integer)
        ' The tests change a record by calling TableEdit, then a SetTableField member, then
        ' TablePost.
        Check(Export(Of FnTable)("ApiTableEdit")(aTable))
    End Sub

    Public Sub TablePost(aTable As Integer)
        Check(Export(Of FnTable)("ApiTablePost")(aTable))
    End Sub

    Public Sub TableCancel(aTable As Integer)
        Check(Export(Of FnTable)("ApiTableCancel")(aTable))
    End Sub

    Public Sub TableFirst(aTable As Integer)
        Check(Export(Of FnTable)("ApiTableFirst")(aTable))
    End Sub

    ''' <summary>
    ''' Moves to the first record whose fields, named in aFields separated by ';', hold aValues.
    ''' </summary>
    Public Function TableLocate(aTable As Integer, aFields As String, aValues As Object(), aCaseInsensitive As Boolean) As Boolean
        ' Each value is turned into text with Convert.ToString, so numbers and booleans are
        ' matched by their string form, and Nothing becomes an empty string.
        Dim values As String() = Array.ConvertAll(aValues, Function(v) Convert.ToString(v))
        Dim k As Integer = Export(Of FnLocate)("ApiTableLocate")(aTable, aFields, values, values.Length, aCaseInsensitive)
        ' The locate result has three outcomes: negative is an error and throws, zero means no
        ' match, and positive means a record was found.
        If k < 0 Then Throw New Exception(GetLastError())
        Return k > 0
    End Function

    Public Sub SetTableFieldAsString(aTable As Integer, aField As String, aValue As String)
        Check(Export(Of FnSetString)("ApiSetFieldAsString")(aTable, aField, aValue))
    End Sub

    Public Sub SetTableFieldAsBoolean(aTable As Integer, aField As String, aValue As Boolean)
        ' A Boolean crosses as the integer 1 or 0 through the integer delegate shape.
        Check(Export(Of FnSetInteger)("ApiSetFieldAsBoolean")(aTable, aField, If(aValue, 1, 0)))
    End Sub

    Public Sub SetTableFieldAsInteger(aTable As Integer, aField As String, aValue As Integer)
        Check(Export(Of FnSetInteger)("ApiSetFieldAsInteger")(aTable, aField, aValue))
    End Sub

    Public Sub SetTableFieldAsFloat(aTable As Integer, aField As String, aValue As Double)
        Check(Export(Of FnSetFloat)("ApiSetFieldAsFloat")(aTable, aField, aValue))
    End Sub

    Public Sub SetTableFieldAsDate(aTable As Integer, aField As String, aValue As Date)
        ' The date crosses as an OLE Automation double: whole days in the integer part, time of
        ' day in the fraction.
        Check(Export(Of FnSetFloat)("ApiSetFieldAsDate")(aTable, aField, aValue.ToOADate()))
    End Sub

    ''' <summary>
    ''' Sets aField to the record of the lookup table whose aLookupField holds aValue.
    ''' </summary>
    Public Sub SetTableLookupField(aTable As Integer, aField As String, aLookupTable As Integer, aLookupField As String, aValue As String)
        ' A value the host cannot find in the lookup table returns zero, so Check throws with the
        ' host's message; BadContractorCancelsItsInsertAndStopsTheImport expects such a message.
        Check(Export(Of FnLookup)("ApiSetLookupField")(aTable, aField, aLookupTable, aLookupField, aValue))
    End Sub

    Public Sub ApiSetDates(aDateFrom As Date, aDateTo As Date, aYear As Integer, aMonth As Integer)
        ' Both dates go as OLE Automation doubles; the year and month pass unchanged.
        Check(Export(Of FnDates)("ApiSetDates")(aDateFrom.ToOADate(), aDateTo.ToOADate(), aYear, aMonth))
    End Sub

    Public Sub kontrRequeryAddTables()
        ' Takes no arguments; only the host's status is checked.
        Check(Export(Of FnNone)("ApiKontrRequeryAddTables")())
    End Sub

    Public Sub fakturyUpdateTotals()
        Check(Export(Of FnNone)("ApiFakturyUpdateTotals")())
    End Sub

    Public Function PelnaKsiegowosc() As Boolean
        ' Any non-zero result counts as True. No Check is made, so a failure reads as False rather
        ' than an exception.
        Return Export(Of FnNone)("ApiPelnaKsiegowosc")() <> 0
    End Function

    ''' <summary>Returns the host's result as it is: zero is success.</summary>
    Public Function ImportFakturFromXML(aFileName As String) As Integer
        ' Not passed through Check, so the caller must test for zero itself.
        Return Export(Of FnFile)("ApiImportFakturFromXML")(aFileName)
    End Function

    ''' <summary>Logs out and frees the library.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Returns early once the library has been freed, so a second Dispose does nothing.
        If fLibrary = IntPtr.Zero Then Exit Sub
        ' The logout result is not checked, so FreeLibrary runs whatever the host returns.
        Export(Of FnNone)("ApiLogout")()
        FreeLibrary(fLibrary)
        ' Clearing the handle arms the guard at the top of Dispose.
        fLibrary = IntPtr.Zero
    End Sub
End Class
End Namespace
