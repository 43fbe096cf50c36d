/*
 * Declares the managed entry points into the native dssce.dll library, which this assembly calls
 * to reach a SQL CE database through a "pipe" connection. Every native object crosses the boundary
 * as a raw IntPtr under the local alias HANDLE, and strings go out as UTF-16 because every import
 * sets CharSet.Unicode. Most calls take a pipe handle first, so a caller creates and opens a pipe
 * before it can open databases, tables, rowsets or commands over it. Some calls instead take a
 * rowset, database or parameter-list handle alone, or only an index. Nothing here wraps a handle
 * in a SafeHandle, so callers release every handle themselves.
 */
using System;
using System.Runtime.InteropServices;

namespace Dallerex.DesktopSqlCe
{
    using HANDLE = System.IntPtr;

    /// <summary>
    /// Holds only static extern methods, so it has no state of its own; any state the calls share
    /// lives on the native side behind the handles passed in. HANDLE is a plain IntPtr, so the
    /// compiler cannot tell a pipe handle from a rowset or database handle, and passing the wrong
    /// kind compiles without complaint.
    /// </summary>
    internal class SqlCeApi
    {
        /// <summary>
        /// The window handle goes to the native side unchanged, and the result comes back as an
        /// untyped pointer that DccManDelete takes later.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE DccManNew(HANDLE hWnd);

        /// <summary>
        /// The runtime builds a native function pointer from the delegate for this call. That
        /// pointer only stays valid while the delegate is reachable, so if the native side keeps
        /// the callback, the caller must hold a reference to the delegate for as long as it may be
        /// invoked.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE DccManNewCB(DccManCallback fnCallBack);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void DccManDelete(HANDLE pDccMan);

        /// <summary>
        /// Takes no arguments and returns the handle that nearly every later import expects as its
        /// first parameter. It must be passed to PipeDelete when done, because no finalizer does
        /// this.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE PipeNew();

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void PipeDelete(HANDLE pPipe);

        /// <summary>
        /// This import and the next name the library without its extension. The runtime on Windows
        /// appends ".dll", so both resolve to the same module as the other imports.
        /// </summary>
        [DllImport("dssce", CharSet = CharSet.Unicode)]
        internal static extern void PipeSetDllPath(HANDLE pPipe, string strPath);

        [DllImport("dssce", CharSet = CharSet.Unicode)]
        internal static extern void PipeEnableInstall(HANDLE pPipe, int bEnable);

        /// <summary>
        /// Each PipeOpen variant takes the pipe handle from PipeNew plus a license handle, and
        /// returns an int status instead of a bool. The socket variants add a server string and
        /// port, and the serial variant adds a port name and baud rate.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeOpenRAPI(HANDLE pPipe, HANDLE pLicense);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeOpenLocal(HANDLE pPipe, HANDLE pLicense);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeOpenSocketByName(HANDLE pPipe, HANDLE pLicense, string strServer, int nPort);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeOpenSocketByAddr(HANDLE pPipe, HANDLE pLicense, string strServer, int nPort);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeOpenSerial(HANDLE pPipe, HANDLE pLicense, string strPort, int nBaudRate);

        /// <summary>
        /// With no MarshalAs, a bool return is read as a 4-byte Win32 BOOL, so any nonzero native
        /// value becomes true.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipeClose(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeIsOpen(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeIsRunning(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeIsAborted(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeEcho(HANDLE pPipe);

        /// <summary>
        /// Both counts go by reference, so the native code writes straight into the caller's
        /// variables. The caller must initialise them before the call, because C# requires it for
        /// ref arguments.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipePeekCommand(HANDLE pPipe, ref int nCode, ref int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipePeekError(HANDLE pPipe, ref int nCode, ref int nSize);

        /// <summary>
        /// The caller allocates the buffer. Since byte is blittable, the array is pinned during the
        /// call and bytes the native side writes land directly in it.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipeGetCommand(HANDLE pPipe, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)] byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipeGetError(HANDLE pPipe,  [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 1)]  byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool PipeWrite(HANDLE pPipe, int dwCode);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeWaitFor(HANDLE pPipe, int dwCode);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeCountErrors(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeCountCommands(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE PipeGetNextError(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void PipeSetTimeout(HANDLE pPipe, int nTimeout);

        /// <summary>
        /// Same lifetime rule as DccManNewCB: the delegate must stay referenced while the native
        /// pipe may still call it. The same applies to the abort callback below.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void PipeSetTimeoutCB(HANDLE pPipe, PipeTimeoutCallback timeoutCallback);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void PipeSetAbortCB(HANDLE pPipe, PipeAbortCallback abortCallback);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeCeFileExists(HANDLE pPipe, string strFileName);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeCopyFileToCe(HANDLE pPipe, string strPcFileName, string strCeFileName);

        /// <summary>
        /// The struct is passed as an out pointer, so the native side fills it and the caller needs
        /// no initial value.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeGetCeOsVersion(HANDLE pPipe, out CEOSVERSIONINFO ceOsVersionInfo);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeSelectServer(HANDLE pPipe, int iIndex);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeSetMaxInputSize(HANDLE pPipe, int nMaxInputSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeCopyFile(HANDLE pPipe, string strExisting, string strNew, int bFailIfExists);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeDeleteFile(HANDLE pPipe, string strFileName);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeGetServerVersion(HANDLE pPipe, out PIPEVERSION pipeVer);

        /// <summary>
        /// Unlike PipeGetServerVersion, this takes no pipe handle, so it can be called before any
        /// pipe exists.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int PipeGetClientVersion(out PIPEVERSION pipeVer);

        /// <summary>
        /// The command definition goes by reference, so native changes to its fields reach the
        /// caller. The error code is written back through nError alongside the returned handle.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCommand(HANDLE pPipe,  ref SQLCOMMAND pCmdDef, string strText, ref int nError);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCmdNew(ref SQLCOMMAND pCmdDef);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCmdNewText(ref SQLCOMMAND pCmdDef, string strText);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void SqlCmdDelete(HANDLE pSqlCmd);

        /// <summary>
        /// The ColumnStatus enum marshals as its underlying integral value. Changing the enum's
        /// underlying type would change what the native side receives.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCmdAddParam(HANDLE pSqlCmd, byte[] data, int nLength, Dallerex.Data.ColumnStatus status, int nMaxLength);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCmdExecute(HANDLE pPipe, HANDLE pSqlCmd, ref int nError);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void SqlCmdDestroy(HANDLE pPipe, int iIndex);

        /// <summary>
        /// Returns an int command index rather than a handle. SetText, Prepare, Exec, ExecRowset,
        /// GetParamInfo and Release all identify the command by this index together with the pipe.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdCreate(HANDLE pPipe);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdRelease(HANDLE pPipe, int iCmd);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdSetText(HANDLE pPipe, int iCmd, string strText);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdPrepare(HANDLE pPipe, int iCmd);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdExec(HANDLE pPipe, int iCmd, ref int nAffectedRows);

        /// <summary>
        /// Unlike SqlCeCmdExec, which reports the affected-row count through a ref int, this
        /// returns a rowset handle that the Move, GetColumn and RowsetClose imports operate on.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCeCmdExecRowset(HANDLE pPipe, int iCmd, int nCursor);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeCmdGetParamInfo(HANDLE pPipe, int iCmd);

        /// <summary>
        /// The parameter list is created from the command index alone, with no pipe.
        /// SqlCeParamListSet then takes the pipe to apply it, and SqlCeParamListDelete returns a
        /// HANDLE rather than void.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCeParamListNew(int iCmd);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeParamListAdd(HANDLE pParamList, byte[] data, int nLength, Dallerex.Data.ColumnStatus status, int nMaxLength);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeParamListSet(HANDLE pPipe, HANDLE pParamList);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCeParamListDelete(HANDLE pParamList);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int RowsetGetResult(HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int GetRowCount(HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int BrowseFiles(HANDLE pPipe, string strSpec, uint dwAttr);

        /// <summary>
        /// Takes only a file index and no pipe or handle, so it reads whatever state the native
        /// side kept from the last BrowseFiles call.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetBrowseList(int iFile, out FILE_REC fr);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool ColumnRename(HANDLE pPipe, string strTable, string strOldColumn, string strNewColumn);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE SqlCeDbNew();

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern void SqlCeDbDelete(HANDLE pDb);

        /// <summary>
        /// Here the encryption flag is a C# bool, marshaled as a 4-byte BOOL, while SqlCeDbCreate
        /// below takes it as an int. Both reach native code as 32-bit values.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbOpen(HANDLE pPipe, HANDLE pDb, string strFileName, string strPassword, bool bEncrypted, string strTempPath);

        /// <summary>
        /// The Ex forms pass all settings in one struct by reference instead of separate strings,
        /// so the native side can also update the struct's fields.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbOpenEx(HANDLE pPipe, HANDLE pDb, ref RSQL_DATABASE dbProps);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbCreateEx(HANDLE pPipe, HANDLE pDb, ref RSQL_DATABASE dbProps);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbGetVersion(HANDLE pDb);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbGetIndex(HANDLE pDb);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbTrack(HANDLE pPipe, HANDLE pDb, int nGeneration);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbTrackMarked(HANDLE pPipe, HANDLE pDb, int nGeneration);

        /// <summary>
        /// The explicit LPWStr attributes pick the same wide-string marshaling that CharSet.Unicode
        /// already gives, so removing them would not change behaviour.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbCreate(HANDLE pPipe, HANDLE pDb, [MarshalAs(UnmanagedType.LPWStr)] string strFileName, [MarshalAs(UnmanagedType.LPWStr)] string strPassword, int bEncrypted, int bOverwrite, [MarshalAs(UnmanagedType.LPWStr)] string strTempPath);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbClose(HANDLE pPipe, HANDLE pDb);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SqlCeDbIsOpen(HANDLE pDb);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int RepairDatabase3(HANDLE pPipe, string strSource, string strDest, int nRepair);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int RepairDatabase(HANDLE pPipe, string strSource, string strDest, int nRepair, int nVersion);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool IndexRename(HANDLE pPipe, string strTable, string strOldIndex, string strNewIndex);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableInsert(HANDLE pPipe, HANDLE pRowset, int nReport);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableUpdate(HANDLE pPipe, HANDLE pRowset, int nReport);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableDelete(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableIgnore(HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableSetIdentity(HANDLE pPipe, ref ALTERIDENTITY alterIdentity);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool SetColumnValueN(HANDLE pRowset, string strColName, byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool SetColumnValueI(HANDLE pRowset, int iColumn, byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SetColumnStatusI(HANDLE pRowset, int iColumn, int nStatus);

        /// <summary>
        /// Rowset handles from SqlCeCmdExecRowset or GetSchemaRowset are closed through this or
        /// TableClose, depending on which opened them; nothing frees them otherwise.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool RowsetClose(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool RowsetGetInfo(HANDLE pRowset, out RowsetInfo pRowsetInfo);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int RowsetCopyColumnI(HANDLE pRowsetSrc, int iColSrc, HANDLE pRowsetTgt, int iColTgt);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MoveFirst(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MoveLast(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MoveNext(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MovePrev(HANDLE pPipe, HANDLE pRowset);

        /// <summary>
        /// The bookmark is an unsigned 32-bit value. A bookmark read as a signed int must be
        /// converted before it is passed here.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MoveBook(HANDLE pPipe, HANDLE pRowset, uint nBookmark);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool MoveRel(HANDLE pPipe, HANDLE pRowset, int nOffset);

        /// <summary>
        /// The caller sizes the array, and nColumns gives its length. The [Out] attribute makes the
        /// marshaller copy each element back into the managed array after the call.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern uint GetColumnInfo(HANDLE pRowset, [Out] COLUMNINFO[] colInfo, int nColumns);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnInfoI(HANDLE pRowset, int iColumn, out COLUMNINFO pColInfo);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnDataN(HANDLE pRowset, string strColName, out COLUMNDATA pColData);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnDataI(HANDLE pRowset, int iColumn, out COLUMNDATA pColData);

        /// <summary>
        /// The buffer is pinned, so the column bytes are copied straight into it. The caller needs
        /// the column length, for example from GetColumnLenI, before sizing the array.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnValueI(HANDLE pRowset, int iColumn, byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnValueN(HANDLE pRowset, string strColName, byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool SetColumnLenN(HANDLE pRowset, string strColName, int nLength);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int GetColumnLenN(HANDLE pRowset, string strColName);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int GetColumnLenI(HANDLE pRowset, int iColumn);

        /// <summary>
        /// Uses out rather than ref for the error code, so the caller need not initialise it,
        /// unlike TableOpen and SqlCommand.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE GetSchemaRowset(HANDLE pPipe, HANDLE pRowset, out int nError);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetAllRows(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetRows(HANDLE pPipe, HANDLE pRowset, int nRows);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int GetNextRow(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetColumnNo(HANDLE pRowset, string strColumn, out int iColumn);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetRowData(HANDLE pPipe, HANDLE pRowset, int dwCode);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool SetRowData(HANDLE pPipe, HANDLE pRowset, int dwCode, bool bOkFail);

        /// <summary>
        /// The seek value for each key column is set by index, then SetSeekStatusI and Seek take
        /// unsigned option flags. Seek is the only one of the three that needs the pipe.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SetSeekValueI(HANDLE pRowset, int iColumn, byte[] pData, int nSize);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SetSeekStatusI(HANDLE pRowset, uint status);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int Seek(HANDLE pPipe, HANDLE pRowset, uint dwSeekOptions);

        /// <summary>
        /// Returns a rowset handle for the table, optionally through an index, and writes any error
        /// code into nError. The handle goes to TableClose when done.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern HANDLE TableOpen(HANDLE pPipe, string strTable, string strIndex, ref int nError);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableClose(HANDLE pPipe, HANDLE pRowset);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool GetTableSchemaInfo(HANDLE pPipe, string strTable);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableRename(HANDLE pPipe, string strOldTable, string strNewTable);

        /// <summary>
        /// The column map array is marked [In, Out], so element values go to native code and any
        /// changes are copied back into the managed array.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern bool TableTransfer(HANDLE pPipe, ref SCHTableTransfer xfer, [In, Out] SCHColumnMap[] map);

        /// <summary>
        /// Guid is a blittable 16-byte struct, so the out parameter lets native code write it in
        /// place. SyncSetClientGuid passes it by reference in the other direction.
        /// </summary>
        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SyncGetClientGuid(HANDLE pPipe, out Guid guid);

        [DllImport("dssce.dll", CharSet = CharSet.Unicode)]
        internal static extern int SyncSetClientGuid(HANDLE pPipe, ref Guid guid);
    }
}
