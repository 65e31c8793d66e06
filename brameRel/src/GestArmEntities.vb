Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Data.Objects

''' <summary>
''' This is the context over the warehouse tables and stored procedures. Like any DbContext it
''' is not thread-safe. Give each unit of work its own instance and dispose it, which also
''' releases the connection.
''' </summary>
Public Class GestArmEntities
    Inherits DbContext

    ''' <summary>
    ''' connstr is handed to DbContext as a name-or-connection-string. Because Code First is
    ''' refused below, it must be either "name=..." or a full entity connection string that
    ''' carries the metadata resource paths. A bare database connection string fails on first
    ''' use, not here.
    ''' </summary>
    Public Sub New(connstr As String)
        ' Only the base constructor runs here, so no connection is opened and no metadata is
        ' loaded yet. EF reads the model and opens the connection on the first query, SaveChanges
        ' or procedure call, and a wrong connstr shows up there.
        MyBase.New(connstr)
    End Sub

    ''' <summary>
    ''' The "name=" prefix makes EF require a connection string entry called GestArmEntities in
    ''' the application configuration and throw if it is missing. Without the prefix, EF would
    ''' treat the text as a database name.
    ''' </summary>
    Public Sub New()
        ' Every instance made with this constructor reads the same configuration entry. To point
        ' the application at another database, change that entry or use the connstr constructor
        ' instead.
        MyBase.New("name=GestArmEntities")
    End Sub

    ''' <summary>
    ''' EF calls this override only while it builds a Code First model, and that happens on first
    ''' use of the context, not in the constructor. A context given the wrong kind of connection
    ''' string is therefore created without error and throws on its first query or procedure call.
    ''' </summary>
    Protected Overrides Sub OnModelCreating(modelBuilder As DbModelBuilder)
        ' Code First model building is refused here. The model has to come from the EDMX
        ' metadata named in the entity connection string. If this context is given a plain
        ' ADO.NET connection string, EF falls back to Code First, reaches this override and
        ' throws UnintentionalCodeFirstException instead of building a model by convention.
        Throw New UnintentionalCodeFirstException()
    End Sub

    ''' <summary>
    ''' Queries through these sets read the mapped tables directly, while the procedures below
    ''' apply whatever rules they contain. Changes made through the sets are written only on
    ''' SaveChanges, but the procedure calls act as soon as they run.
    ''' </summary>
    Public Property velvovo_ARM_Encomendas As DbSet(Of velvovo_ARM_Encomendas)
    ''' <summary>
    ''' DbContext assigns an instance to each of these public-setter DbSet properties while it is
    ''' being constructed, so none of them is Nothing on a new context. A set whose entity type is
    ''' missing from the EDMX model throws only when it is first used.
    ''' </summary>
    Public Property velvovo_ARM_EstadoEncomendas As DbSet(Of velvovo_ARM_EstadoEncomendas)
    ''' <summary>
    ''' A query through a set does not run until it is enumerated, and each enumeration goes back to
    ''' the database. If the same rows are read several times in one unit of work, materialize them
    ''' once with ToList.
    ''' </summary>
    Public Property velvovo_ARM_PrioridadeEncomendas As DbSet(Of velvovo_ARM_PrioridadeEncomendas)
    ''' <summary>
    ''' Rows loaded through these sets are tracked by the context, and the procedure wrappers below
    ''' do not touch that tracking. If a procedure changes a row already loaded here, the tracked
    ''' copy stays stale until it is reloaded, for example with Entry(x).Reload.
    ''' </summary>
    Public Property velvovo_ARM_EncEmExpTransf As DbSet(Of velvovo_ARM_EncEmExpTransf)
    ''' <summary>
    ''' Find on a set first looks at the entities this context already tracks, and queries the
    ''' database only when the key is not among them. It can therefore return a copy loaded before a
    ''' procedure changed that row.
    ''' </summary>
    Public Property velvovo_ARM_ArtigosEmRecolha As DbSet(Of velvovo_ARM_ArtigosEmRecolha)
    ''' <summary>
    ''' A procedure that reads one of these tables does not see rows added or edited through a set
    ''' until SaveChanges has run. Call SaveChanges before a procedure call that depends on those
    ''' changes.
    ''' </summary>
    Public Property velvovo_ARM_Utilizadores As DbSet(Of velvovo_ARM_Utilizadores)
    ''' <summary>
    ''' SaveChanges writes the pending inserts, updates and deletes of all these sets in one
    ''' transaction, so a failure in any of them rolls back the rest. Procedure calls made earlier
    ''' in the unit of work are not part of that transaction.
    ''' </summary>
    Public Property velvovo_ARM_EncEmExpLines As DbSet(Of velvovo_ARM_EncEmExpLines)
    ''' <summary>
    ''' AsNoTracking on a query through a set returns rows the context does not track. That avoids
    ''' stale tracked copies for read-only use, but edits to those rows are not saved by
    ''' SaveChanges.
    ''' </summary>
    Public Property velvovo_ARM_InvContagem As DbSet(Of velvovo_ARM_InvContagem)
    Public Property velvovo_ARM_Terminais As DbSet(Of velvovo_ARM_Terminais)
    ''' <summary>
    ''' If the EDMX relates velvovo_ARM_Inventario_Hdr and velvovo_ARM_Inventario_Lns, a single
    ''' SaveChanges inserts them in the order that relationship needs, whatever order the Add calls
    ''' were made in.
    ''' </summary>
    Public Property velvovo_ARM_Inventario_Hdr As DbSet(Of velvovo_ARM_Inventario_Hdr)
    Public Property velvovo_ARM_Parametros As DbSet(Of velvovo_ARM_Parametros)
    Public Property velvovo_ARM_Inventario_Lns As DbSet(Of velvovo_ARM_Inventario_Lns)
    Public Property velvovo_ARM_EncConferenciaHeader As DbSet(Of velvovo_ARM_EncConferenciaHeader)

    ''' <summary>
    ''' Both filters are optional, and Nothing for either reaches the procedure as NULL, so the
    ''' procedure decides what a missing date or user means. The wrappers are Overridable so a
    ''' test double can replace a call without a database.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmPreparacao_Get(dATADESDE As Nullable(Of DateTime), uSERID As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_EncomEmPreparacao_Get_Result)
        ' A null argument still needs a typed ObjectParameter. The type lets EF build the
        ' store parameter and send DBNull, which an untyped null could not do. Every wrapper
        ' below repeats this pattern. The parameter names must match the function import's
        ' parameter names, because ExecuteFunction binds by name.
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        ' The user parameter is named USERID here and in several wrappers below, but others name
        ' it USER or UTILIZADOR. Each string has to match its own function import, so copying a
        ' parameter line from one wrapper to another can break binding at run time.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        ' ExecuteFunction sends the command as soon as it is called, and the ObjectResult then
        ' streams rows from an open data reader. The result can be enumerated only once; a
        ' second enumeration throws. Until it is fully read or disposed the connection stays
        ' busy, so another call on this context can fail unless the provider allows multiple
        ' active result sets.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomEmPreparacao_Get_Result)("velvovo_ARM_EncomEmPreparacao_Get", dATADESDEParameter, uSERIDParameter)
    End Function

    ''' <summary>
    ''' The Integer returned is the affected-row count, not a value produced by the procedure.
    ''' Every argument is sent on each call, and one left as Nothing arrives as NULL. What NULL
    ''' does to the stored value is up to the procedure.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmPreparacao_Upd(iD As Nullable(Of Integer), pRIORIDADE As Nullable(Of Integer), eSTADO As Nullable(Of Integer), dATAPREVISTA As Nullable(Of DateTime), uSERID As Nullable(Of Integer), oBS As String) As Integer
        ' iD is Nullable only because the function import declares it that way. A call with iD as
        ' Nothing still runs the procedure, which then receives NULL as its ID.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        ' pRIORIDADE and eSTADO are adjacent Integers. Passing them in swapped places compiles and
        ' sends each value under the other's parameter name.
        Dim pRIORIDADEParameter As ObjectParameter = If(pRIORIDADE.HasValue, New ObjectParameter("PRIORIDADE", pRIORIDADE), New ObjectParameter("PRIORIDADE", GetType(Integer)))
        Dim eSTADOParameter As ObjectParameter = If(eSTADO.HasValue, New ObjectParameter("ESTADO", eSTADO), New ObjectParameter("ESTADO", GetType(Integer)))
        ' dATAPREVISTA is sent with its full time part. A value built from DateTime.Today carries
        ' midnight, while one built from DateTime.Now carries the current time, so the two reach
        ' the procedure as different values for the same day.
        Dim dATAPREVISTAParameter As ObjectParameter = If(dATAPREVISTA.HasValue, New ObjectParameter("DATAPREVISTA", dATAPREVISTA), New ObjectParameter("DATAPREVISTA", GetType(DateTime)))
        ' uSERID is the fifth positional argument here but the second in
        ' velvovo_ARM_EncomEmPreparacao_Get, so an argument list copied between the two has to be
        ' rearranged.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        ' Strings are tested only for Nothing. An empty string is sent as an empty value, not
        ' as NULL, so a caller that means "no value" must pass Nothing.
        Dim oBSParameter As ObjectParameter = If(oBS IsNot Nothing, New ObjectParameter("OBS", oBS), New ObjectParameter("OBS", GetType(String)))
        ' The non-generic ExecuteFunction reads no rows and returns the provider's affected-row
        ' count. No data reader is left open after this call, so another command on this context
        ' can follow at once.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_EncomEmPreparacao_Upd", iDParameter, pRIORIDADEParameter, eSTADOParameter, dATAPREVISTAParameter, uSERIDParameter, oBSParameter)
    End Function

    ''' <summary>
    ''' The ObjectResult is returned before any row is read. If a caller returns it out of a Using
    ''' block that disposes this context, the context is gone by the time the rows are read, and
    ''' reading fails.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomParaExpedicao_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_EncomParaExpedicao_Get_Result)
        ' A Nullable(Of DateTime) holding DateTime.MinValue has HasValue True, so it is sent as
        ' that date rather than as NULL. Only an empty Nullable takes the typed-null branch.
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        ' The generic ExecuteFunction materializes each row into
        ' velvovo_ARM_EncomParaExpedicao_Get_Result as it is read, following the function import's
        ' column mapping in the EDMX. If the procedure renames or drops a mapped column,
        ' materialization fails.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomParaExpedicao_Get_Result)("velvovo_ARM_EncomParaExpedicao_Get", dATADESDEParameter)
    End Function

    ''' <summary>
    ''' rESULT is an output parameter. The caller creates it with the procedure's parameter name
    ''' and type, and reads rESULT.Value after the call returns. This wrapper passes it through
    ''' untouched.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmExpedicao_Ins(eNCOMENDA As Nullable(Of Integer), uSERID As Nullable(Of Integer), tERMINAL As String, rESULT As ObjectParameter) As Integer
        ' rESULT is handed to ExecuteFunction as is, so its name must match the procedure's output
        ' parameter in the function import for the call to bind. Only the three inputs are built
        ' here.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        ' The Integer returned is only the affected-row count. What the procedure reports
        ' comes back in rESULT.Value.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_EncomEmExpedicao_Ins", eNCOMENDAParameter, uSERIDParameter, tERMINALParameter, rESULT)
    End Function

    ''' <summary>
    ''' This has the same contract as the insert above: read rESULT.Value after the call, and
    ''' treat the Integer as a row count only.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmExpedicao_Del(eNCOMENDA As Nullable(Of Integer), uSERID As Nullable(Of Integer), rESULT As ObjectParameter) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        ' When the command completes, EF writes the procedure's output value into the caller's
        ' rESULT object itself. That is how the wrapper returns only a row count and still hands
        ' back the result without a copy.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_EncomEmExpedicao_Del", eNCOMENDAParameter, uSERIDParameter, rESULT)
    End Function

    ''' <summary>
    ''' The rows keep the connection busy until they are read to the end or disposed. Wrapping the
    ''' result in a Using block, or calling ToList at once, frees the connection before the next
    ''' call on this context.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmExpedicao_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_EncomEmExpedicao_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomEmExpedicao_Get_Result)("velvovo_ARM_EncomEmExpedicao_Get", dATADESDEParameter)
    End Function

    ''' <summary>
    ''' With no parameters, only the procedure name is sent. Each call runs the procedure again, so
    ''' the rows reflect the database at that moment and nothing from an earlier call is reused.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomEmRecolha_Get() As ObjectResult(Of velvovo_ARM_EncomEmRecolha_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomEmRecolha_Get_Result)("velvovo_ARM_EncomEmRecolha_Get")
    End Function

    ''' <summary>
    ''' Each quantity is independent. One passed as Nothing reaches the procedure as NULL, not
    ''' as zero, while 0 is sent as a real zero.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ArtigosEncomenda_Upd(iD As Nullable(Of Integer), qNTREC As Nullable(Of Decimal), qNTSEP As Nullable(Of Decimal), qNTTRF As Nullable(Of Decimal), tRFLIN As Nullable(Of Integer)) As Integer
        ' qNTREC, qNTSEP and qNTTRF are three adjacent Decimals. Any two passed in swapped order
        ' compile and go to the procedure under each other's names.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Dim qNTRECParameter As ObjectParameter = If(qNTREC.HasValue, New ObjectParameter("QNTREC", qNTREC), New ObjectParameter("QNTREC", GetType(Decimal)))
        Dim qNTSEPParameter As ObjectParameter = If(qNTSEP.HasValue, New ObjectParameter("QNTSEP", qNTSEP), New ObjectParameter("QNTSEP", GetType(Decimal)))
        Dim qNTTRFParameter As ObjectParameter = If(qNTTRF.HasValue, New ObjectParameter("QNTTRF", qNTTRF), New ObjectParameter("QNTTRF", GetType(Decimal)))
        ' tRFLIN is an Integer after the three Decimals. VB widens an Integer to Decimal
        ' implicitly, so a line number passed by mistake for qNTTRF still compiles.
        Dim tRFLINParameter As ObjectParameter = If(tRFLIN.HasValue, New ObjectParameter("TRFLIN", tRFLIN), New ObjectParameter("TRFLIN", GetType(Integer)))
        ' Unless the procedure suppresses counts, the count includes every row that any of its
        ' statements touches. It need not equal the number of target rows, so it is a weak test of
        ' what happened.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_ArtigosEncomenda_Upd", iDParameter, qNTRECParameter, qNTSEPParameter, qNTTRFParameter, tRFLINParameter)
    End Function

    ''' <summary>
    ''' This is mapped as a non-query, so no result set reaches the caller. The Integer is only
    ''' the affected-row count the database reports, and it can be -1 when the procedure
    ''' suppresses row counts.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomProntas_Get(dATADESDE As Nullable(Of DateTime)) As Integer
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        ' No reader stays open after this non-query call, so the connection is free for the next
        ' command on this context as soon as it returns.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_EncomProntas_Get", dATADESDEParameter)
    End Function

    ''' <summary>
    ''' Each call runs the procedure again with the given bound. To use the same rows more than
    ''' once, keep the list built from the first enumeration, because the ObjectResult itself can be
    ''' read only once.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomParaRecolha_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_EncomParaRecolha_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomParaRecolha_Get_Result)("velvovo_ARM_EncomParaRecolha_Get", dATADESDEParameter)
    End Function

    ''' <summary>
    ''' There is no output parameter here. A failure shows up only as an exception raised by the
    ''' database, or through the returned row count.
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomendaToRecolha_Ins(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uSER As Nullable(Of Integer)) As Integer
        ' The order here is eNCOMENDA, tERMINAL, then uSER, and the user parameter is named USER
        ' rather than USERID. The name sent must match this function import, not the name other
        ' wrappers use.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uSERParameter As ObjectParameter = If(uSER.HasValue, New ObjectParameter("USER", uSER), New ObjectParameter("USER", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_EncomendaToRecolha_Ins", eNCOMENDAParameter, tERMINALParameter, uSERParameter)
    End Function

    ''' <summary>
    ''' The DbSet velvovo_ARM_ArtigosEmRecolha and this wrapper share a name stem but yield
    ''' different types. Objects from one cannot be used where the other's type is expected.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ArtigosEmRecolha_Get() As ObjectResult(Of velvovo_ARM_ArtigosEmRecolha_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_ArtigosEmRecolha_Get_Result)("velvovo_ARM_ArtigosEmRecolha_Get")
    End Function

    ''' <summary>
    ''' eRRO is an output parameter the caller must create. Whatever the procedure sets in it is
    ''' available only through eRRO.Value after the call.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_Del(iD As Nullable(Of Integer), eRRO As ObjectParameter) As Integer
        ' EF writes into eRRO each time a call completes. If the caller reuses one ObjectParameter
        ' for several calls, each call overwrites the value the previous one left.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Utilizadores_Del", iDParameter, eRRO)
    End Function

    ''' <summary>
    ''' With iD as Nothing the procedure receives NULL, and the procedure decides whether that
    ''' returns no row, several rows or an error. Callers that want one record should pass a value.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_Get(iD As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_Utilizadores_Get_Result)
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        ' The result is still a sequence when one row is wanted. FirstOrDefault reads the first
        ' row, disposes the enumerator and so frees the connection. It returns Nothing when there
        ' are no rows.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Utilizadores_Get_Result)("velvovo_ARM_Utilizadores_Get", iDParameter)
    End Function

    ''' <summary>
    ''' aCTIVOS is passed as given, and Nothing sends NULL. The procedure defines which values
    ''' select which users.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_GetAll(aCTIVOS As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_Utilizadores_GetAll_Result)
        ' aCTIVOS is an Integer, not a Boolean. In VB, CInt(True) is -1, not 1, and with Option
        ' Strict Off a True passed here is sent as -1. That matters if the procedure compares
        ' against 1.
        Dim aCTIVOSParameter As ObjectParameter = If(aCTIVOS.HasValue, New ObjectParameter("ACTIVOS", aCTIVOS), New ObjectParameter("ACTIVOS", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Utilizadores_GetAll_Result)("velvovo_ARM_Utilizadores_GetAll", aCTIVOSParameter)
    End Function

    ''' <summary>
    ''' nIVEL is a Short, so the store parameter is typed as a 16-bit integer. pASSWORD is sent
    ''' exactly as passed, and only Nothing becomes NULL. eRRO is read after the call.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_Ins(cODUTIL As String, nOME As String, pASSWORD As String, nIVEL As Nullable(Of Short), eRRO As ObjectParameter) As Integer
        ' cODUTIL, nOME and pASSWORD are three adjacent Strings. Any two swapped at a call site
        ' compile and reach the procedure under each other's names.
        Dim cODUTILParameter As ObjectParameter = If(cODUTIL IsNot Nothing, New ObjectParameter("CODUTIL", cODUTIL), New ObjectParameter("CODUTIL", GetType(String)))
        Dim nOMEParameter As ObjectParameter = If(nOME IsNot Nothing, New ObjectParameter("NOME", nOME), New ObjectParameter("NOME", GetType(String)))
        Dim pASSWORDParameter As ObjectParameter = If(pASSWORD IsNot Nothing, New ObjectParameter("PASSWORD", pASSWORD), New ObjectParameter("PASSWORD", GetType(String)))
        ' Turning an Integer into nIVEL needs a narrowing conversion under Option Strict. For
        ' example, CShort(40000) throws OverflowException because Short holds only -32768 to
        ' 32767.
        Dim nIVELParameter As ObjectParameter = If(nIVEL.HasValue, New ObjectParameter("NIVEL", nIVEL), New ObjectParameter("NIVEL", GetType(Short)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Utilizadores_Ins", cODUTILParameter, nOMEParameter, pASSWORDParameter, nIVELParameter, eRRO)
    End Function

    ''' <summary>
    ''' Every field is sent on each update, and a missing string or Nullable arrives as NULL. A
    ''' caller changing one field must pass the current values of the others unless the
    ''' procedure ignores NULLs.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_Upd(iD As Nullable(Of Integer), cODUTIL As String, nOME As String, pASSWORD As String, nIVEL As Nullable(Of Short), aCTIVO As Nullable(Of Short), eRRO As ObjectParameter) As Integer
        ' Compared with velvovo_ARM_Utilizadores_Ins, this adds iD first and aCTIVO after nIVEL.
        ' nIVEL and aCTIVO are adjacent Shorts, so swapping them compiles.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Dim cODUTILParameter As ObjectParameter = If(cODUTIL IsNot Nothing, New ObjectParameter("CODUTIL", cODUTIL), New ObjectParameter("CODUTIL", GetType(String)))
        Dim nOMEParameter As ObjectParameter = If(nOME IsNot Nothing, New ObjectParameter("NOME", nOME), New ObjectParameter("NOME", GetType(String)))
        Dim pASSWORDParameter As ObjectParameter = If(pASSWORD IsNot Nothing, New ObjectParameter("PASSWORD", pASSWORD), New ObjectParameter("PASSWORD", GetType(String)))
        Dim nIVELParameter As ObjectParameter = If(nIVEL.HasValue, New ObjectParameter("NIVEL", nIVEL), New ObjectParameter("NIVEL", GetType(Short)))
        ' aCTIVO has the same conversion rule as nIVEL. A Boolean converted with CShort(True)
        ' becomes -1, not 1, before it is sent.
        Dim aCTIVOParameter As ObjectParameter = If(aCTIVO.HasValue, New ObjectParameter("ACTIVO", aCTIVO), New ObjectParameter("ACTIVO", GetType(Short)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Utilizadores_Upd", iDParameter, cODUTILParameter, nOMEParameter, pASSWORDParameter, nIVELParameter, aCTIVOParameter, eRRO)
    End Function

    ''' <summary>
    ''' iD is an output parameter. After the call, iD.Value holds what the procedure set for
    ''' this login. The Integer returned is only the row count.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Utilizadores_ValidateLogin(cODUTIL As String, pASSWORD As String, iD As ObjectParameter) As Integer
        ' cODUTIL and pASSWORD are adjacent Strings, so swapping them compiles and sends each
        ' under the other's name. This wrapper does no trimming or case change, so the procedure
        ' sees exactly what was passed.
        Dim cODUTILParameter As ObjectParameter = If(cODUTIL IsNot Nothing, New ObjectParameter("CODUTIL", cODUTIL), New ObjectParameter("CODUTIL", GetType(String)))
        Dim pASSWORDParameter As ObjectParameter = If(pASSWORD IsNot Nothing, New ObjectParameter("PASSWORD", pASSWORD), New ObjectParameter("PASSWORD", GetType(String)))
        ' iD.Value is typed Object. If the procedure leaves the output NULL, converting it does
        ' not give a usable number: Nothing becomes 0 under CInt, and DBNull.Value makes CInt
        ' throw. Check the value before converting.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Utilizadores_ValidateLogin", cODUTILParameter, pASSWORDParameter, iD)
    End Function

    ''' <summary>
    ''' eNCOMENDA is the only input. A caller holding a plain Integer passes it directly, because VB
    ''' widens Integer to Nullable(Of Integer).
    ''' </summary>
    Public Overridable Function velvovo_ARM_EncomHeader_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_EncomHeader_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_EncomHeader_Get_Result)("velvovo_ARM_EncomHeader_Get", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' These rows stream while the caller enumerates. Calling velvovo_ARM_ArtigosEncomenda_Upd
    ''' inside that loop sends a second command on the same connection, so call ToList first unless
    ''' the connection allows multiple active result sets.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ArtigosEncomenda_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_ArtigosEncomenda_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_ArtigosEncomenda_Get_Result)("velvovo_ARM_ArtigosEncomenda_Get", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' codBarras is sent exactly as given, including leading zeros and trailing spaces. This
    ''' wrapper does not trim or normalize, so any cleanup must happen before the call.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Inventario_ValidaCodBarras(codBarras As String) As ObjectResult(Of velvovo_ARM_Inventario_ValidaCodBarras_Result)
        Dim codBarrasParameter As ObjectParameter = If(codBarras IsNot Nothing, New ObjectParameter("CodBarras", codBarras), New ObjectParameter("CodBarras", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Inventario_ValidaCodBarras_Result)("velvovo_ARM_Inventario_ValidaCodBarras", codBarrasParameter)
    End Function

    ''' <summary>
    ''' The argument list matches velvovo_ARM_EncomEmExpedicao_Del, but a different procedure runs.
    ''' A call site wired to the wrong one gives no compile error, so check the method name.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasEmExpedicao_Del(eNCOMENDA As Nullable(Of Integer), uSERID As Nullable(Of Integer), rESULT As ObjectParameter) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasEmExpedicao_Del", eNCOMENDAParameter, uSERIDParameter, rESULT)
    End Function

    ''' <summary>
    ''' The argument list and order match velvovo_ARM_EncomEmExpedicao_Ins, but this binds to a
    ''' different procedure. rESULT again is the caller's output object, filled when the call
    ''' completes.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaExpedicao_Set(eNCOMENDA As Nullable(Of Integer), uSERID As Nullable(Of Integer), tERMINAL As String, rESULT As ObjectParameter) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaExpedicao_Set", eNCOMENDAParameter, uSERIDParameter, tERMINALParameter, rESULT)
    End Function

    ''' <summary>
    ''' mODO is passed through as an Integer, and the values it accepts are defined by the
    ''' procedure.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaRecolha_Set(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uSER As Nullable(Of Integer), mODO As Nullable(Of Integer)) As Integer
        ' The user goes third as USER and mODO goes last. The argument list of
        ' velvovo_ARM_EncomendaToRecolha_Ins plus a trailing mODO lines up with this one position
        ' for position.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uSERParameter As ObjectParameter = If(uSER.HasValue, New ObjectParameter("USER", uSER), New ObjectParameter("USER", GetType(Integer)))
        ' A mODO of Nothing sends NULL, not 0. If the procedure treats NULL and 0 differently,
        ' those two calls are not equivalent.
        Dim mODOParameter As ObjectParameter = If(mODO.HasValue, New ObjectParameter("MODO", mODO), New ObjectParameter("MODO", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaRecolha_Set", eNCOMENDAParameter, tERMINALParameter, uSERParameter, mODOParameter)
    End Function

    ''' <summary>
    ''' The argument order here is user, terminal, order, while the PrepEncomendas setters take
    ''' order, terminal, user. VB binds these positionally, so an order number and a user ID
    ''' passed in swapped places still compile, because both are Integer.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoTotal_Set(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), rESULT As ObjectParameter) As Integer
        ' For example, with an eNCOMENDA of 120 and a user of 7, writing the call in the
        ' PrepEncomendas order sends USERID 120 and ENCOMENDA 7, and it compiles.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_SeparacaoTotal_Set", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, rESULT)
    End Function

    ''' <summary>
    ''' This setter and the ParaPronta_Set and ParaSeparacao_Set wrappers below have the same
    ''' signature, so only the method name decides which procedure runs. Apart from an exception,
    ''' each reports back only the row count.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaFinalizar_Set(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uSER As Nullable(Of Integer)) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uSERParameter As ObjectParameter = If(uSER.HasValue, New ObjectParameter("USER", uSER), New ObjectParameter("USER", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaFinalizar_Set", eNCOMENDAParameter, tERMINALParameter, uSERParameter)
    End Function

    ''' <summary>
    ''' This takes the same inputs in the same order as the _Finalizar_ setter above. Only the
    ''' function import name on the Return line differs.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaPronta_Set(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uSER As Nullable(Of Integer)) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uSERParameter As ObjectParameter = If(uSER.HasValue, New ObjectParameter("USER", uSER), New ObjectParameter("USER", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaPronta_Set", eNCOMENDAParameter, tERMINALParameter, uSERParameter)
    End Function

    ''' <summary>
    ''' Each call for the same eNCOMENDA runs the procedure again. This wrapper keeps no state that
    ''' would make a repeated call do nothing.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaSeparacao_Set(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uSER As Nullable(Of Integer)) As Integer
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uSERParameter As ObjectParameter = If(uSER.HasValue, New ObjectParameter("USER", uSER), New ObjectParameter("USER", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaSeparacao_Set", eNCOMENDAParameter, tERMINALParameter, uSERParameter)
    End Function

    ''' <summary>
    ''' This has the same argument list as velvovo_ARM_EncomEmPreparacao_Upd but calls a
    ''' different procedure. The two are not interchangeable, even though every call site would
    ''' compile with either.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendaPropriedades_Set(iD As Nullable(Of Integer), pRIORIDADE As Nullable(Of Integer), eSTADO As Nullable(Of Integer), dATAPREVISTA As Nullable(Of DateTime), uSERID As Nullable(Of Integer), oBS As String) As Integer
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Dim pRIORIDADEParameter As ObjectParameter = If(pRIORIDADE.HasValue, New ObjectParameter("PRIORIDADE", pRIORIDADE), New ObjectParameter("PRIORIDADE", GetType(Integer)))
        Dim eSTADOParameter As ObjectParameter = If(eSTADO.HasValue, New ObjectParameter("ESTADO", eSTADO), New ObjectParameter("ESTADO", GetType(Integer)))
        Dim dATAPREVISTAParameter As ObjectParameter = If(dATAPREVISTA.HasValue, New ObjectParameter("DATAPREVISTA", dATAPREVISTA), New ObjectParameter("DATAPREVISTA", GetType(DateTime)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim oBSParameter As ObjectParameter = If(oBS IsNot Nothing, New ObjectParameter("OBS", oBS), New ObjectParameter("OBS", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendaPropriedades_Set", iDParameter, pRIORIDADEParameter, eSTADOParameter, dATAPREVISTAParameter, uSERIDParameter, oBSParameter)
    End Function

    ''' <summary>
    ''' Every Recolha and Separacao wrapper below, this one included, begins with uSERID, tERMINAL
    ''' and eNCOMENDA in that order. The single-item lookups then add the String aRTIGO.
    ''' </summary>
    Public Overridable Function velvovo_ARM_RecolhaArtigo_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGO As String) As ObjectResult(Of velvovo_ARM_RecolhaArtigo_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_RecolhaArtigo_Get_Result)("velvovo_ARM_RecolhaArtigo_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOParameter)
    End Function

    ''' <summary>
    ''' oRDENACAO and mODOBASE are adjacent Integers passed through unchanged. Their accepted values
    ''' are defined by the procedure, and swapping them compiles.
    ''' </summary>
    Public Overridable Function velvovo_ARM_RecolhaArtigos_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), oRDENACAO As Nullable(Of Integer), mODOBASE As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_RecolhaArtigos_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim oRDENACAOParameter As ObjectParameter = If(oRDENACAO.HasValue, New ObjectParameter("ORDENACAO", oRDENACAO), New ObjectParameter("ORDENACAO", GetType(Integer)))
        Dim mODOBASEParameter As ObjectParameter = If(mODOBASE.HasValue, New ObjectParameter("MODOBASE", mODOBASE), New ObjectParameter("MODOBASE", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_RecolhaArtigos_Get_Result)("velvovo_ARM_RecolhaArtigos_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, oRDENACAOParameter, mODOBASEParameter)
    End Function

    ''' <summary>
    ''' aRTIGOBASE sits fourth, between eNCOMENDA and oRDENACAO. The argument list of
    ''' velvovo_ARM_RecolhaArtigos_Get cannot be reused by appending one value; the string has to be
    ''' inserted in the middle.
    ''' </summary>
    Public Overridable Function velvovo_ARM_RecolhaProximoArtigo_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGOBASE As String, oRDENACAO As Nullable(Of Integer), mODOBASE As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_RecolhaProximoArtigo_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOBASEParameter As ObjectParameter = If(aRTIGOBASE IsNot Nothing, New ObjectParameter("ARTIGOBASE", aRTIGOBASE), New ObjectParameter("ARTIGOBASE", GetType(String)))
        Dim oRDENACAOParameter As ObjectParameter = If(oRDENACAO.HasValue, New ObjectParameter("ORDENACAO", oRDENACAO), New ObjectParameter("ORDENACAO", GetType(Integer)))
        Dim mODOBASEParameter As ObjectParameter = If(mODOBASE.HasValue, New ObjectParameter("MODOBASE", mODOBASE), New ObjectParameter("MODOBASE", GetType(Integer)))
        ' The result can hold no rows. FirstOrDefault then returns Nothing, so test for it before
        ' reading any field.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_RecolhaProximoArtigo_Get_Result)("velvovo_ARM_RecolhaProximoArtigo_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOBASEParameter, oRDENACAOParameter, mODOBASEParameter)
    End Function

    ''' <summary>
    ''' This _Set returns rows, but the quantity is written when ExecuteFunction runs, before
    ''' the ObjectResult is read. Ignoring the result does not undo the write. It should still
    ''' be disposed to release the connection.
    ''' </summary>
    Public Overridable Function velvovo_ARM_RecolhaQuantidade_Set(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGO As String, qUANTIDADE As Nullable(Of Decimal)) As ObjectResult(Of velvovo_ARM_RecolhaQuantidade_Set_Result)
        ' Each call sends the given quantity again, so calling twice with qUANTIDADE 5 runs the
        ' procedure twice with 5. Whether that adds to a stored amount or replaces it is up to the
        ' procedure.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        ' qUANTIDADE is a Decimal, so a fractional amount such as 2.5 is sent as 2.5. An Integer
        ' argument widens to Decimal without a cast.
        Dim qUANTIDADEParameter As ObjectParameter = If(qUANTIDADE.HasValue, New ObjectParameter("QUANTIDADE", qUANTIDADE), New ObjectParameter("QUANTIDADE", GetType(Decimal)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_RecolhaQuantidade_Set_Result)("velvovo_ARM_RecolhaQuantidade_Set", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOParameter, qUANTIDADEParameter)
    End Function

    ''' <summary>
    ''' The inputs and their order match velvovo_ARM_RecolhaArtigo_Get, but this binds to the
    ''' Separacao procedure and its own result type. Rows of one type cannot be assigned to a
    ''' variable of the other.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoArtigo_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGO As String) As ObjectResult(Of velvovo_ARM_SeparacaoArtigo_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_SeparacaoArtigo_Get_Result)("velvovo_ARM_SeparacaoArtigo_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOParameter)
    End Function

    ''' <summary>
    ''' This mirrors velvovo_ARM_RecolhaArtigos_Get argument for argument, including the adjacent
    ''' Integers oRDENACAO and mODOBASE, which can be swapped without a compile error.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoArtigos_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), oRDENACAO As Nullable(Of Integer), mODOBASE As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_SeparacaoArtigos_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim oRDENACAOParameter As ObjectParameter = If(oRDENACAO.HasValue, New ObjectParameter("ORDENACAO", oRDENACAO), New ObjectParameter("ORDENACAO", GetType(Integer)))
        Dim mODOBASEParameter As ObjectParameter = If(mODOBASE.HasValue, New ObjectParameter("MODOBASE", mODOBASE), New ObjectParameter("MODOBASE", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_SeparacaoArtigos_Get_Result)("velvovo_ARM_SeparacaoArtigos_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, oRDENACAOParameter, mODOBASEParameter)
    End Function

    ''' <summary>
    ''' This mirrors velvovo_ARM_RecolhaProximoArtigo_Get, with the String aRTIGOBASE fourth and the
    ''' two Integers after it.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoProximoArtigo_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGOBASE As String, oRDENACAO As Nullable(Of Integer), mODOBASE As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_SeparacaoProximoArtigo_Get_Result)
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOBASEParameter As ObjectParameter = If(aRTIGOBASE IsNot Nothing, New ObjectParameter("ARTIGOBASE", aRTIGOBASE), New ObjectParameter("ARTIGOBASE", GetType(String)))
        Dim oRDENACAOParameter As ObjectParameter = If(oRDENACAO.HasValue, New ObjectParameter("ORDENACAO", oRDENACAO), New ObjectParameter("ORDENACAO", GetType(Integer)))
        Dim mODOBASEParameter As ObjectParameter = If(mODOBASE.HasValue, New ObjectParameter("MODOBASE", mODOBASE), New ObjectParameter("MODOBASE", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_SeparacaoProximoArtigo_Get_Result)("velvovo_ARM_SeparacaoProximoArtigo_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOBASEParameter, oRDENACAOParameter, mODOBASEParameter)
    End Function

    ''' <summary>
    ''' This works like velvovo_ARM_RecolhaQuantidade_Set. The quantity is written at call time,
    ''' and the returned rows only report on it.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoQuantidade_Set(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), aRTIGO As String, qUANTIDADE As Nullable(Of Decimal)) As ObjectResult(Of velvovo_ARM_SeparacaoQuantidade_Set_Result)
        ' A qUANTIDADE of Nothing sends NULL, while 0 sends a real zero. The procedure decides
        ' which of the two, if either, clears a quantity.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        Dim qUANTIDADEParameter As ObjectParameter = If(qUANTIDADE.HasValue, New ObjectParameter("QUANTIDADE", qUANTIDADE), New ObjectParameter("QUANTIDADE", GetType(Decimal)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_SeparacaoQuantidade_Set_Result)("velvovo_ARM_SeparacaoQuantidade_Set", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, aRTIGOParameter, qUANTIDADEParameter)
    End Function

    ''' <summary>
    ''' Only eNCOMENDA is sent. Unlike the Separacao lookups above, this one needs no user or
    ''' terminal.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoQuantSatisfeita_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_SeparacaoQuantSatisfeita_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_SeparacaoQuantSatisfeita_Get_Result)("velvovo_ARM_SeparacaoQuantSatisfeita_Get", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' nUMLIN and nUMLINSAT are both output parameters. The caller creates each with the
    ''' procedure's parameter name and type, and reads them after the call.
    ''' </summary>
    Public Overridable Function velvovo_ARM_SeparacaoLinhasSatisfeitas_Get(eNCOMENDA As Nullable(Of Integer), nUMLIN As ObjectParameter, nUMLINSAT As ObjectParameter) As Integer
        ' nUMLIN and nUMLINSAT are both ObjectParameter. Because ExecuteFunction binds by name,
        ' passing them in swapped positions still fills each object by its own name, not by
        ' position.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_SeparacaoLinhasSatisfeitas_Get", eNCOMENDAParameter, nUMLIN, nUMLINSAT)
    End Function

    ''' <summary>
    ''' This read and the three parameterless reads below run their procedures on every call. A
    ''' caller that needs the same list several times should keep the first ToList result rather
    ''' than calling again.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Armazens_Get() As ObjectResult(Of velvovo_ARM_Armazens_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Armazens_Get_Result)("velvovo_ARM_Armazens_Get")
    End Function

    Public Overridable Function velvovo_ARM_Sectores_Get() As ObjectResult(Of velvovo_ARM_Sectores_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Sectores_Get_Result)("velvovo_ARM_Sectores_Get")
    End Function

    Public Overridable Function velvovo_ARM_TiposDocumento_Get() As ObjectResult(Of velvovo_ARM_TiposDocumento_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_TiposDocumento_Get_Result)("velvovo_ARM_TiposDocumento_Get")
    End Function

    Public Overridable Function velvovo_ARM_Unidades_Get() As ObjectResult(Of velvovo_ARM_Unidades_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Unidades_Get_Result)("velvovo_ARM_Unidades_Get")
    End Function

    ''' <summary>
    ''' tPDOC and sERIE are adjacent Strings, and aNO and nUMDOC are adjacent Integers, so either
    ''' pair compiles when swapped. For example, with aNO 10 and nUMDOC 15 swapped, the procedure
    ''' receives ANO 15 and NUMDOC 10.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendaConvertida_Set(tPDOC As String, sERIE As String, aNO As Nullable(Of Integer), nUMDOC As Nullable(Of Integer)) As Integer
        Dim tPDOCParameter As ObjectParameter = If(tPDOC IsNot Nothing, New ObjectParameter("TPDOC", tPDOC), New ObjectParameter("TPDOC", GetType(String)))
        Dim sERIEParameter As ObjectParameter = If(sERIE IsNot Nothing, New ObjectParameter("SERIE", sERIE), New ObjectParameter("SERIE", GetType(String)))
        Dim aNOParameter As ObjectParameter = If(aNO.HasValue, New ObjectParameter("ANO", aNO), New ObjectParameter("ANO", GetType(Integer)))
        Dim nUMDOCParameter As ObjectParameter = If(nUMDOC.HasValue, New ObjectParameter("NUMDOC", nUMDOC), New ObjectParameter("NUMDOC", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendaConvertida_Set", tPDOCParameter, sERIEParameter, aNOParameter, nUMDOCParameter)
    End Function

    Public Overridable Function velvovo_ARM_InventarioContagem_Get(integrado As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_InventarioContagem_Get_Result)
        Dim integradoParameter As ObjectParameter = If(integrado.HasValue, New ObjectParameter("Integrado", integrado), New ObjectParameter("Integrado", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_InventarioContagem_Get_Result)("velvovo_ARM_InventarioContagem_Get", integradoParameter)
    End Function

    ''' <summary>
    ''' idHdr is an output parameter read after the call. dataCriacao is sent as given, with no
    ''' time-zone conversion.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Inventario_Ins(dataCriacao As Nullable(Of DateTime), descricao As String, tipo As Nullable(Of Integer), idHdr As ObjectParameter) As Integer
        ' The time part of dataCriacao is sent too, so Date.Now and Date.Today give different
        ' values for the same day. Nothing sends NULL.
        Dim dataCriacaoParameter As ObjectParameter = If(dataCriacao.HasValue, New ObjectParameter("DataCriacao", dataCriacao), New ObjectParameter("DataCriacao", GetType(DateTime)))
        Dim descricaoParameter As ObjectParameter = If(descricao IsNot Nothing, New ObjectParameter("Descricao", descricao), New ObjectParameter("Descricao", GetType(String)))
        Dim tipoParameter As ObjectParameter = If(tipo.HasValue, New ObjectParameter("Tipo", tipo), New ObjectParameter("Tipo", GetType(Integer)))
        ' idHdr.Value is typed Object. A caller that passes it on to the wrappers taking an idHdr
        ' argument must first convert it to Integer.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Inventario_Ins", dataCriacaoParameter, descricaoParameter, tipoParameter, idHdr)
    End Function

    Public Overridable Function velvovo_ARM_InventarioHeader_Get(idHdr As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_InventarioHeader_Get_Result)
        Dim idHdrParameter As ObjectParameter = If(idHdr.HasValue, New ObjectParameter("IdHdr", idHdr), New ObjectParameter("IdHdr", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_InventarioHeader_Get_Result)("velvovo_ARM_InventarioHeader_Get", idHdrParameter)
    End Function

    ''' <summary>
    ''' lstIds travels as one string that the procedure parses, so its format must match what
    ''' the procedure expects. Nothing and an empty string are sent differently.
    ''' </summary>
    Public Overridable Function velvovo_ARM_InventarioLinhasToDoc_Get(idHdr As Nullable(Of Integer), lstIds As String) As ObjectResult(Of velvovo_ARM_InventarioLinhasToDoc_Get_Result)
        ' The wrapper does not parse, validate or count lstIds. A malformed list fails, if it
        ' fails at all, inside the procedure.
        Dim idHdrParameter As ObjectParameter = If(idHdr.HasValue, New ObjectParameter("IdHdr", idHdr), New ObjectParameter("IdHdr", GetType(Integer)))
        Dim lstIdsParameter As ObjectParameter = If(lstIds IsNot Nothing, New ObjectParameter("LstIds", lstIds), New ObjectParameter("LstIds", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_InventarioLinhasToDoc_Get_Result)("velvovo_ARM_InventarioLinhasToDoc_Get", idHdrParameter, lstIdsParameter)
    End Function

    ''' <summary>
    ''' The eleven arguments are idHdr and lstIds, then three groups (Inv, Que, Sob) each
    ''' ordered Tp, Num, Ser. The Tp and Ser strings of neighbouring groups can be swapped
    ''' without a compile error, so keep this order at every call site.
    ''' </summary>
    Public Overridable Function velvovo_ARM_InventarioLinhasGerados_Set(idHdr As Nullable(Of Integer), lstIds As String, invTp As String, invNum As Nullable(Of Integer), invSer As String, queTp As String, queNum As Nullable(Of Integer), queSer As String, sobTp As String, sobNum As Nullable(Of Integer), sobSer As String) As Integer
        ' If a caller builds lstIds once and passes the same string here and to
        ' velvovo_ARM_InventarioLinhasToDoc_Get, both procedures receive identical text, because
        ' neither wrapper changes it.
        Dim idHdrParameter As ObjectParameter = If(idHdr.HasValue, New ObjectParameter("IdHdr", idHdr), New ObjectParameter("IdHdr", GetType(Integer)))
        Dim lstIdsParameter As ObjectParameter = If(lstIds IsNot Nothing, New ObjectParameter("LstIds", lstIds), New ObjectParameter("LstIds", GetType(String)))
        Dim invTpParameter As ObjectParameter = If(invTp IsNot Nothing, New ObjectParameter("InvTp", invTp), New ObjectParameter("InvTp", GetType(String)))
        ' invNum, queNum and sobNum are the only Integers in the groups, each between two Strings.
        ' Under Option Strict On, shifting a group by one place puts a String into an Integer slot
        ' and fails to compile, which catches that slip.
        Dim invNumParameter As ObjectParameter = If(invNum.HasValue, New ObjectParameter("InvNum", invNum), New ObjectParameter("InvNum", GetType(Integer)))
        Dim invSerParameter As ObjectParameter = If(invSer IsNot Nothing, New ObjectParameter("InvSer", invSer), New ObjectParameter("InvSer", GetType(String)))
        Dim queTpParameter As ObjectParameter = If(queTp IsNot Nothing, New ObjectParameter("QueTp", queTp), New ObjectParameter("QueTp", GetType(String)))
        Dim queNumParameter As ObjectParameter = If(queNum.HasValue, New ObjectParameter("QueNum", queNum), New ObjectParameter("QueNum", GetType(Integer)))
        Dim queSerParameter As ObjectParameter = If(queSer IsNot Nothing, New ObjectParameter("QueSer", queSer), New ObjectParameter("QueSer", GetType(String)))
        Dim sobTpParameter As ObjectParameter = If(sobTp IsNot Nothing, New ObjectParameter("SobTp", sobTp), New ObjectParameter("SobTp", GetType(String)))
        Dim sobNumParameter As ObjectParameter = If(sobNum.HasValue, New ObjectParameter("SobNum", sobNum), New ObjectParameter("SobNum", GetType(Integer)))
        Dim sobSerParameter As ObjectParameter = If(sobSer IsNot Nothing, New ObjectParameter("SobSer", sobSer), New ObjectParameter("SobSer", GetType(String)))
        ' The eleven parameters bind by name, so the order on this line only has to include each
        ' of them. The order that matters is the positional order callers use when calling the
        ' wrapper.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_InventarioLinhasGerados_Set", idHdrParameter, lstIdsParameter, invTpParameter, invNumParameter, invSerParameter, queTpParameter, queNumParameter, queSerParameter, sobTpParameter, sobNumParameter, sobSerParameter)
    End Function

    Public Overridable Function velvovo_ARM_InventarioLinhas_Get(idHdr As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_InventarioLinhas_Get_Result)
        Dim idHdrParameter As ObjectParameter = If(idHdr.HasValue, New ObjectParameter("IdHdr", idHdr), New ObjectParameter("IdHdr", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_InventarioLinhas_Get_Result)("velvovo_ARM_InventarioLinhas_Get", idHdrParameter)
    End Function

    ''' <summary>
    ''' This is also mapped as a non-query. Rows the procedure selects are not returned, and the
    ''' Integer is the affected-row count.
    ''' </summary>
    Public Overridable Function velvovo_ARM_InventarioContagemBC_Get() As Integer
        ' This is the only parameterless wrapper in the class that returns an Integer instead of
        ' rows. Whatever the procedure does runs on each call, and the caller gets back only the
        ' count.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_InventarioContagemBC_Get")
    End Function

    Public Overridable Function velvovo_ARM_Artigo_Get(cODIGO As String) As ObjectResult(Of velvovo_ARM_Artigo_Get_Result)
        ' cODIGO is sent as given. The same code with different case or padding reaches the
        ' procedure as a different string.
        Dim cODIGOParameter As ObjectParameter = If(cODIGO IsNot Nothing, New ObjectParameter("CODIGO", cODIGO), New ObjectParameter("CODIGO", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Artigo_Get_Result)("velvovo_ARM_Artigo_Get", cODIGOParameter)
    End Function

    ''' <summary>
    ''' erro and dataExiste are output parameters, both read after the call. preparacao and
    ''' comando are passed through as Integers.
    ''' </summary>
    Public Overridable Function velvovo_ARM_InventarioContagem_Integrar(idInvCont As Nullable(Of Integer), preparacao As Nullable(Of Integer), comando As Nullable(Of Integer), erro As ObjectParameter, dataExiste As ObjectParameter) As Integer
        ' idInvCont, preparacao and comando are three adjacent Integers, so any two swapped
        ' compile. erro and dataExiste bind by their own names, so their positions do not change
        ' which value each receives.
        Dim idInvContParameter As ObjectParameter = If(idInvCont.HasValue, New ObjectParameter("IdInvCont", idInvCont), New ObjectParameter("IdInvCont", GetType(Integer)))
        Dim preparacaoParameter As ObjectParameter = If(preparacao.HasValue, New ObjectParameter("Preparacao", preparacao), New ObjectParameter("Preparacao", GetType(Integer)))
        Dim comandoParameter As ObjectParameter = If(comando.HasValue, New ObjectParameter("Comando", comando), New ObjectParameter("Comando", GetType(Integer)))
        ' EF writes both output values only after the command completes. If the procedure raises
        ' an error, ExecuteFunction throws and the caller should not read either output.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_InventarioContagem_Integrar", idInvContParameter, preparacaoParameter, comandoParameter, erro, dataExiste)
    End Function

    ''' <summary>
    ''' nOVOCTRLPLF and nOVOCTRLVEN go in, while aNTCTRLPLF and aNTCTRLVEN are output
    ''' parameters. The caller creates both output parameters and reads them after the call.
    ''' </summary>
    Public Overridable Function velvovo_ARM_Cliente_ControlaPlafond_Set(cODIGO As String, nOVOCTRLPLF As Nullable(Of Integer), nOVOCTRLVEN As Nullable(Of Integer), aNTCTRLPLF As ObjectParameter, aNTCTRLVEN As ObjectParameter) As Integer
        ' cODIGO is the only String. nOVOCTRLPLF and nOVOCTRLVEN are adjacent Integers, so
        ' swapping them compiles and sends each under the other's name.
        Dim cODIGOParameter As ObjectParameter = If(cODIGO IsNot Nothing, New ObjectParameter("CODIGO", cODIGO), New ObjectParameter("CODIGO", GetType(String)))
        Dim nOVOCTRLPLFParameter As ObjectParameter = If(nOVOCTRLPLF.HasValue, New ObjectParameter("NOVOCTRLPLF", nOVOCTRLPLF), New ObjectParameter("NOVOCTRLPLF", GetType(Integer)))
        Dim nOVOCTRLVENParameter As ObjectParameter = If(nOVOCTRLVEN.HasValue, New ObjectParameter("NOVOCTRLVEN", nOVOCTRLVEN), New ObjectParameter("NOVOCTRLVEN", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_Cliente_ControlaPlafond_Set", cODIGOParameter, nOVOCTRLPLFParameter, nOVOCTRLVENParameter, aNTCTRLPLF, aNTCTRLVEN)
    End Function

    ''' <summary>
    ''' existencia is an output parameter, and the value comes back only in existencia.Value.
    ''' The Integer returned is the row count.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ArtExistencia_Get(artigo As String, existencia As ObjectParameter) As Integer
        ' artigo is sent as given. existencia is filled only when the command completes, and its
        ' Value is an Object that must be converted to whatever type the caller needs.
        Dim artigoParameter As ObjectParameter = If(artigo IsNot Nothing, New ObjectParameter("Artigo", artigo), New ObjectParameter("Artigo", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_ArtExistencia_Get", artigoParameter, existencia)
    End Function

    ''' <summary>
    ''' sERIEORIGINAL is an Integer while sERIE is a String. Passing one where the other is
    ''' expected fails to compile rather than converting.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendaPropriedadesExt_Set(iD As Nullable(Of Integer), tPDOC As String, sERIE As String, aNO As Nullable(Of Integer), nUMERO As Nullable(Of Integer), sERIEORIGINAL As Nullable(Of Integer)) As Integer
        ' iD comes first, then tPDOC and sERIE as adjacent Strings, then aNO, nUMERO and
        ' sERIEORIGINAL as three adjacent Integers. Within each run, swapped arguments compile.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Dim tPDOCParameter As ObjectParameter = If(tPDOC IsNot Nothing, New ObjectParameter("TPDOC", tPDOC), New ObjectParameter("TPDOC", GetType(String)))
        Dim sERIEParameter As ObjectParameter = If(sERIE IsNot Nothing, New ObjectParameter("SERIE", sERIE), New ObjectParameter("SERIE", GetType(String)))
        Dim aNOParameter As ObjectParameter = If(aNO.HasValue, New ObjectParameter("ANO", aNO), New ObjectParameter("ANO", GetType(Integer)))
        Dim nUMEROParameter As ObjectParameter = If(nUMERO.HasValue, New ObjectParameter("NUMERO", nUMERO), New ObjectParameter("NUMERO", GetType(Integer)))
        Dim sERIEORIGINALParameter As ObjectParameter = If(sERIEORIGINAL.HasValue, New ObjectParameter("SERIEORIGINAL", sERIEORIGINAL), New ObjectParameter("SERIEORIGINAL", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendaPropriedadesExt_Set", iDParameter, tPDOCParameter, sERIEParameter, aNOParameter, nUMEROParameter, sERIEORIGINALParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendaPropriedades_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result)
        ' Reading through this wrapper and writing with velvovo_ARM_PrepEncomendaPropriedades_Set
        ' are separate commands, and nothing here locks the row. Another session can change it
        ' between the two calls.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result)("velvovo_ARM_PrepEncomendaPropriedades_Get", eNCOMENDAParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result)
        ' This read and the PrepEncomendas reads below each take one DATADESDE. The exceptions are
        ' NaoSatisfeitas_Get, which also takes uSERID, and EmRecolha_Get, which takes no date at
        ' all.
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result)("velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasBoasParaRecolha_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasBoasParaRecolha_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasBoasParaRecolha_Get_Result)("velvovo_ARM_PrepEncomendasBoasParaRecolha_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasEmExpedicao_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result)("velvovo_ARM_PrepEncomendasEmExpedicao_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasEmRecolha_Get() As ObjectResult(Of velvovo_ARM_PrepEncomendasEmRecolha_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasEmRecolha_Get_Result)("velvovo_ARM_PrepEncomendasEmRecolha_Get")
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasEmSeparacao_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasEmSeparacao_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasEmSeparacao_Get_Result)("velvovo_ARM_PrepEncomendasEmSeparacao_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get(dATADESDE As Nullable(Of DateTime), uSERID As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result)
        ' The names and order, DATADESDE then USERID, match velvovo_ARM_EncomEmPreparacao_Get, so
        ' one argument list works for both.
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result)("velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get", dATADESDEParameter, uSERIDParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasProntas_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasProntas_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasProntas_Get_Result)("velvovo_ARM_PrepEncomendasProntas_Get", dATADESDEParameter)
    End Function

    ''' <summary>
    ''' Each ExecuteFunction call runs in its own transaction when the caller has none open. If
    ''' a caller pairs this delete with velvovo_ARM_PackingList_LineAdd calls, a failure partway
    ''' through leaves the earlier calls committed. To make them all-or-nothing, the caller must
    ''' start a transaction first.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PackingList_Del(eNCOMENDA As Nullable(Of Integer)) As Integer
        ' Called before a series of LineAdd calls, this runs and commits on its own unless the
        ' caller has already opened a transaction on this context, for example with
        ' Database.BeginTransaction.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PackingList_Del", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' This takes ten positional arguments, with adjacent Strings (aRTIGO, nOME, cODBARRAS) and
    ''' adjacent Decimals (fACTOR, uNIDADES). Swapped arguments of the same type compile and are
    ''' stored silently. cAIXAS is an Integer, while pALETES is a String.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PackingList_LineAdd(eNCOMENDA As Nullable(Of Integer), eNCLINHA As Nullable(Of Integer), aRTIGO As String, nOME As String, cODBARRAS As String, fACTOR As Nullable(Of Decimal), uNIDADES As Nullable(Of Decimal), cAIXAS As Nullable(Of Integer), pALETES As String, oRDEM As Nullable(Of Integer)) As Integer
        ' eNCOMENDA and eNCLINHA are adjacent Integers at the start, so swapping them compiles.
        ' For example, with eNCOMENDA 120 and eNCLINHA 3 swapped, the procedure receives ENCOMENDA
        ' 3 and ENCLINHA 120.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim eNCLINHAParameter As ObjectParameter = If(eNCLINHA.HasValue, New ObjectParameter("ENCLINHA", eNCLINHA), New ObjectParameter("ENCLINHA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        Dim nOMEParameter As ObjectParameter = If(nOME IsNot Nothing, New ObjectParameter("NOME", nOME), New ObjectParameter("NOME", GetType(String)))
        Dim cODBARRASParameter As ObjectParameter = If(cODBARRAS IsNot Nothing, New ObjectParameter("CODBARRAS", cODBARRAS), New ObjectParameter("CODBARRAS", GetType(String)))
        ' An Integer passed for fACTOR or uNIDADES widens to Decimal without a cast. An Integer
        ' meant for cAIXAS, passed one place early, therefore compiles as uNIDADES.
        Dim fACTORParameter As ObjectParameter = If(fACTOR.HasValue, New ObjectParameter("FACTOR", fACTOR), New ObjectParameter("FACTOR", GetType(Decimal)))
        Dim uNIDADESParameter As ObjectParameter = If(uNIDADES.HasValue, New ObjectParameter("UNIDADES", uNIDADES), New ObjectParameter("UNIDADES", GetType(Decimal)))
        Dim cAIXASParameter As ObjectParameter = If(cAIXAS.HasValue, New ObjectParameter("CAIXAS", cAIXAS), New ObjectParameter("CAIXAS", GetType(Integer)))
        Dim pALETESParameter As ObjectParameter = If(pALETES IsNot Nothing, New ObjectParameter("PALETES", pALETES), New ObjectParameter("PALETES", GetType(String)))
        ' oRDEM is sent exactly as given. The wrapper does not assign or renumber it, so the
        ' caller supplies the value for each line it adds.
        Dim oRDEMParameter As ObjectParameter = If(oRDEM.HasValue, New ObjectParameter("ORDEM", oRDEM), New ObjectParameter("ORDEM", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PackingList_LineAdd", eNCOMENDAParameter, eNCLINHAParameter, aRTIGOParameter, nOMEParameter, cODBARRASParameter, fACTORParameter, uNIDADESParameter, cAIXASParameter, pALETESParameter, oRDEMParameter)
    End Function

    Public Overridable Function velvovo_ARM_PackingList_LineDel(iD As Nullable(Of Integer)) As Integer
        ' Only the line iD is passed here, while velvovo_ARM_PackingList_Del takes an eNCOMENDA.
        ' Both take one Nullable(Of Integer), so a call to the wrong one still compiles.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PackingList_LineDel", iDParameter)
    End Function

    ''' <summary>
    ''' This has the same layout as LineAdd, with the line iD first. Every field is sent, so a
    ''' value left as Nothing goes to the procedure as NULL.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PackingList_LineUpd(iD As Nullable(Of Integer), eNCOMENDA As Nullable(Of Integer), eNCLINHA As Nullable(Of Integer), aRTIGO As String, nOME As String, cODBARRAS As String, fACTOR As Nullable(Of Decimal), uNIDADES As Nullable(Of Decimal), cAIXAS As Nullable(Of Integer), pALETES As String, oRDEM As Nullable(Of Integer)) As Integer
        ' iD, eNCOMENDA and eNCLINHA form a run of three Integers, and any swap within it
        ' compiles. A LineAdd argument list with the line iD put in front lines up exactly.
        Dim iDParameter As ObjectParameter = If(iD.HasValue, New ObjectParameter("ID", iD), New ObjectParameter("ID", GetType(Integer)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim eNCLINHAParameter As ObjectParameter = If(eNCLINHA.HasValue, New ObjectParameter("ENCLINHA", eNCLINHA), New ObjectParameter("ENCLINHA", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        Dim nOMEParameter As ObjectParameter = If(nOME IsNot Nothing, New ObjectParameter("NOME", nOME), New ObjectParameter("NOME", GetType(String)))
        Dim cODBARRASParameter As ObjectParameter = If(cODBARRAS IsNot Nothing, New ObjectParameter("CODBARRAS", cODBARRAS), New ObjectParameter("CODBARRAS", GetType(String)))
        Dim fACTORParameter As ObjectParameter = If(fACTOR.HasValue, New ObjectParameter("FACTOR", fACTOR), New ObjectParameter("FACTOR", GetType(Decimal)))
        Dim uNIDADESParameter As ObjectParameter = If(uNIDADES.HasValue, New ObjectParameter("UNIDADES", uNIDADES), New ObjectParameter("UNIDADES", GetType(Decimal)))
        Dim cAIXASParameter As ObjectParameter = If(cAIXAS.HasValue, New ObjectParameter("CAIXAS", cAIXAS), New ObjectParameter("CAIXAS", GetType(Integer)))
        Dim pALETESParameter As ObjectParameter = If(pALETES IsNot Nothing, New ObjectParameter("PALETES", pALETES), New ObjectParameter("PALETES", GetType(String)))
        Dim oRDEMParameter As ObjectParameter = If(oRDEM.HasValue, New ObjectParameter("ORDEM", oRDEM), New ObjectParameter("ORDEM", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PackingList_LineUpd", iDParameter, eNCOMENDAParameter, eNCLINHAParameter, aRTIGOParameter, nOMEParameter, cODBARRASParameter, fACTORParameter, uNIDADESParameter, cAIXASParameter, pALETESParameter, oRDEMParameter)
    End Function

    Public Overridable Function velvovo_ARM_PackingList_Print(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_PackingList_Print_Result)
        ' Print and velvovo_ARM_PackingList_Get below take the same single eNCOMENDA but return
        ' different result types. The name on each Return line decides which procedure runs.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PackingList_Print_Result)("velvovo_ARM_PackingList_Print", eNCOMENDAParameter)
    End Function

    Public Overridable Function velvovo_ARM_PackingList_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_PackingList_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PackingList_Get_Result)("velvovo_ARM_PackingList_Get", eNCOMENDAParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasArtEmExpedicao_Get() As ObjectResult(Of velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result)
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result)("velvovo_ARM_PrepEncomendasArtEmExpedicao_Get")
    End Function

    Public Overridable Function velvovo_ARM_RecolhaArtigosEX_Get(uSERID As Nullable(Of Integer), tERMINAL As String, eNCOMENDA As Nullable(Of Integer), oRDENACAO As Nullable(Of Integer), mODOBASE As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_RecolhaArtigosEX_Get_Result)
        ' This takes the same five arguments in the same order as velvovo_ARM_RecolhaArtigos_Get,
        ' but calls a separate procedure with its own result type. Switching a call site between
        ' them changes the row type it receives.
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim oRDENACAOParameter As ObjectParameter = If(oRDENACAO.HasValue, New ObjectParameter("ORDENACAO", oRDENACAO), New ObjectParameter("ORDENACAO", GetType(Integer)))
        Dim mODOBASEParameter As ObjectParameter = If(mODOBASE.HasValue, New ObjectParameter("MODOBASE", mODOBASE), New ObjectParameter("MODOBASE", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_RecolhaArtigosEX_Get_Result)("velvovo_ARM_RecolhaArtigosEX_Get", uSERIDParameter, tERMINALParameter, eNCOMENDAParameter, oRDENACAOParameter, mODOBASEParameter)
    End Function

    ''' <summary>
    ''' This returns the procedure's single nullable Integer column instead of an affected-row
    ''' count. The procedure's work is done at call time. Reading the value with FirstOrDefault
    ''' gives Nothing both when no row comes back and when the row holds NULL, so the two cases
    ''' cannot be told apart.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ConfTerminar_Set(eNCOMENDA As Nullable(Of Integer), tERMINAL As String, uTILIZADOR As Nullable(Of Integer), oBSFECHO As String) As ObjectResult(Of Nullable(Of Integer))
        ' The user parameter is named UTILIZADOR here, not USER or USERID as in other wrappers.
        ' oBSFECHO follows the usual string rule.
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Dim tERMINALParameter As ObjectParameter = If(tERMINAL IsNot Nothing, New ObjectParameter("TERMINAL", tERMINAL), New ObjectParameter("TERMINAL", GetType(String)))
        Dim uTILIZADORParameter As ObjectParameter = If(uTILIZADOR.HasValue, New ObjectParameter("UTILIZADOR", uTILIZADOR), New ObjectParameter("UTILIZADOR", GetType(Integer)))
        Dim oBSFECHOParameter As ObjectParameter = If(oBSFECHO IsNot Nothing, New ObjectParameter("OBSFECHO", oBSFECHO), New ObjectParameter("OBSFECHO", GetType(String)))
        ' ExecuteFunction(Of Nullable(Of Integer)) reads the first column of each row as that
        ' type. If the procedure returns a column of another type, reading fails rather than
        ' converting the value.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of Nullable(Of Integer))("velvovo_ARM_ConfTerminar_Set", eNCOMENDAParameter, tERMINALParameter, uTILIZADORParameter, oBSFECHOParameter)
    End Function

    Public Overridable Function velvovo_ARM_HistConferencias_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_HistConferencias_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_HistConferencias_Get_Result)("velvovo_ARM_HistConferencias_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_ConfLinhas_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_ConfLinhas_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_ConfLinhas_Get_Result)("velvovo_ARM_ConfLinhas_Get", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' This has the same scalar shape as velvovo_ARM_ConfTerminar_Set. The effect happens at
    ''' call time, and the single nullable Integer is read from the first row.
    ''' </summary>
    Public Overridable Function velvovo_ARM_ConfReabrir_Set(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of Nullable(Of Integer))
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        ' Only eNCOMENDA is sent. Unlike the ConfTerminar setter, no terminal, user or text goes
        ' with this call.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of Nullable(Of Integer))("velvovo_ARM_ConfReabrir_Set", eNCOMENDAParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendasParaPckList_Get(dATADESDE As Nullable(Of DateTime)) As ObjectResult(Of velvovo_ARM_PrepEncomendasParaPckList_Get_Result)
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendasParaPckList_Get_Result)("velvovo_ARM_PrepEncomendasParaPckList_Get", dATADESDEParameter)
    End Function

    Public Overridable Function velvovo_ARM_PrepEncomendaNxtCabDetails_Get(eNCOMENDA As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_PrepEncomendaNxtCabDetails_Get_Result)
        Dim eNCOMENDAParameter As ObjectParameter = If(eNCOMENDA.HasValue, New ObjectParameter("ENCOMENDA", eNCOMENDA), New ObjectParameter("ENCOMENDA", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_PrepEncomendaNxtCabDetails_Get_Result)("velvovo_ARM_PrepEncomendaNxtCabDetails_Get", eNCOMENDAParameter)
    End Function

    ''' <summary>
    ''' contagemFinal as Nothing sends NULL, while 0 sends a real zero count. unidContagem and
    ''' armazem are sent as given.
    ''' </summary>
    Public Overridable Function velvovo_ARM_InventarioContagem_Upd(id As Nullable(Of Integer), unidContagem As String, contagemFinal As Nullable(Of Decimal), armazem As String) As Integer
        ' unidContagem and armazem are both Strings, so swapping them compiles even though they
        ' are not adjacent. The other pairs differ in type and fail to compile when swapped under
        ' Option Strict On.
        Dim idParameter As ObjectParameter = If(id.HasValue, New ObjectParameter("Id", id), New ObjectParameter("Id", GetType(Integer)))
        Dim unidContagemParameter As ObjectParameter = If(unidContagem IsNot Nothing, New ObjectParameter("UnidContagem", unidContagem), New ObjectParameter("UnidContagem", GetType(String)))
        ' contagemFinal is a Decimal, so a fractional count such as 12.5 is sent as 12.5. This
        ' wrapper does no rounding.
        Dim contagemFinalParameter As ObjectParameter = If(contagemFinal.HasValue, New ObjectParameter("ContagemFinal", contagemFinal), New ObjectParameter("ContagemFinal", GetType(Decimal)))
        Dim armazemParameter As ObjectParameter = If(armazem IsNot Nothing, New ObjectParameter("Armazem", armazem), New ObjectParameter("Armazem", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_InventarioContagem_Upd", idParameter, unidContagemParameter, contagemFinalParameter, armazemParameter)
    End Function

    ''' <summary>
    ''' This has the same scalar shape as velvovo_ARM_ConfTerminar_Set, but the value is a
    ''' Decimal. A Nothing from FirstOrDefault does not distinguish an empty result from a NULL
    ''' percentage value.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PercentagemSatisfacaoQuant(encomendaId As Nullable(Of Integer)) As ObjectResult(Of Nullable(Of Decimal))
        ' The parameter is sent as EncomendaId, not ENCOMENDA as in most wrappers. The string has
        ' to match this function import's spelling.
        Dim encomendaIdParameter As ObjectParameter = If(encomendaId.HasValue, New ObjectParameter("EncomendaId", encomendaId), New ObjectParameter("EncomendaId", GetType(Integer)))
        ' For example, If(result.FirstOrDefault(), 0D) turns both no row and a NULL value into 0,
        ' which cannot be told apart from a real 0.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of Nullable(Of Decimal))("velvovo_ARM_PercentagemSatisfacaoQuant", encomendaIdParameter)
    End Function

    ''' <summary>
    ''' eNCID and lINID are adjacent Integers, so swapping them compiles. qUANT as Nothing sends
    ''' NULL rather than zero.
    ''' </summary>
    Public Overridable Function velvovo_ARM_PrepEncomendasParaSeparacaoLinhaExtraSave_Set(eNCID As Nullable(Of Integer), lINID As Nullable(Of Integer), aRTIGO As String, aRTDESCR As String, qUANT As Nullable(Of Decimal)) As Integer
        Dim eNCIDParameter As ObjectParameter = If(eNCID.HasValue, New ObjectParameter("ENCID", eNCID), New ObjectParameter("ENCID", GetType(Integer)))
        Dim lINIDParameter As ObjectParameter = If(lINID.HasValue, New ObjectParameter("LINID", lINID), New ObjectParameter("LINID", GetType(Integer)))
        Dim aRTIGOParameter As ObjectParameter = If(aRTIGO IsNot Nothing, New ObjectParameter("ARTIGO", aRTIGO), New ObjectParameter("ARTIGO", GetType(String)))
        ' aRTIGO and aRTDESCR are adjacent Strings too, so they can also be swapped without a
        ' compile error.
        Dim aRTDESCRParameter As ObjectParameter = If(aRTDESCR IsNot Nothing, New ObjectParameter("ARTDESCR", aRTDESCR), New ObjectParameter("ARTDESCR", GetType(String)))
        Dim qUANTParameter As ObjectParameter = If(qUANT.HasValue, New ObjectParameter("QUANT", qUANT), New ObjectParameter("QUANT", GetType(Decimal)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction("velvovo_ARM_PrepEncomendasParaSeparacaoLinhaExtraSave_Set", eNCIDParameter, lINIDParameter, aRTIGOParameter, aRTDESCRParameter, qUANTParameter)
    End Function

    Public Overridable Function velvovo_ARM_Series_Get(tPDOC As String) As ObjectResult(Of velvovo_ARM_Series_Get_Result)
        ' tPDOC is sent as given. Other wrappers that take a tPDOC and a sERIE do not check that
        ' the sERIE came from this list.
        Dim tPDOCParameter As ObjectParameter = If(tPDOC IsNot Nothing, New ObjectParameter("TPDOC", tPDOC), New ObjectParameter("TPDOC", GetType(String)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_Series_Get_Result)("velvovo_ARM_Series_Get", tPDOCParameter)
    End Function

    Public Overridable Function velvovo_ARM_HistEncomendas_Get(dATADESDE As Nullable(Of DateTime), uSERID As Nullable(Of Integer)) As ObjectResult(Of velvovo_ARM_HistEncomendas_Get_Result)
        ' The names and order, DATADESDE then USERID, match velvovo_ARM_EncomEmPreparacao_Get and
        ' velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get.
        Dim dATADESDEParameter As ObjectParameter = If(dATADESDE.HasValue, New ObjectParameter("DATADESDE", dATADESDE), New ObjectParameter("DATADESDE", GetType(DateTime)))
        Dim uSERIDParameter As ObjectParameter = If(uSERID.HasValue, New ObjectParameter("USERID", uSERID), New ObjectParameter("USERID", GetType(Integer)))
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_HistEncomendas_Get_Result)("velvovo_ARM_HistEncomendas_Get", dATADESDEParameter, uSERIDParameter)
    End Function

    ''' <summary>
    ''' The filters come in pairs (INI, FIN) for the dates, VEND, CLI and ART. A bound left as
    ''' Nothing is sent as NULL, and the procedure decides whether an open bound means no limit
    ''' on that side.
    ''' </summary>
    Public Overridable Function velvovo_ARM_HistRupturas_Get(dATAINI As Nullable(Of DateTime), dATAFIN As Nullable(Of DateTime), vENDINI As String, vENDFIN As String, cLIINI As String, cLIFIN As String, aRTINI As String, aRTFIN As String) As ObjectResult(Of velvovo_ARM_HistRupturas_Get_Result)
        ' dATAINI and dATAFIN are adjacent DateTimes, and the wrapper does not reorder them. A
        ' reversed range compiles and is sent reversed, so the caller has to check that dATAINI is
        ' not later than dATAFIN.
        Dim dATAINIParameter As ObjectParameter = If(dATAINI.HasValue, New ObjectParameter("DATAINI", dATAINI), New ObjectParameter("DATAINI", GetType(DateTime)))
        Dim dATAFINParameter As ObjectParameter = If(dATAFIN.HasValue, New ObjectParameter("DATAFIN", dATAFIN), New ObjectParameter("DATAFIN", GetType(DateTime)))
        ' All six String bounds share one type, so a pair put in the wrong slots still compiles.
        ' For example, cLIINI and cLIFIN passed in the VEND positions are sent as VENDINI and
        ' VENDFIN.
        Dim vENDINIParameter As ObjectParameter = If(vENDINI IsNot Nothing, New ObjectParameter("VENDINI", vENDINI), New ObjectParameter("VENDINI", GetType(String)))
        Dim vENDFINParameter As ObjectParameter = If(vENDFIN IsNot Nothing, New ObjectParameter("VENDFIN", vENDFIN), New ObjectParameter("VENDFIN", GetType(String)))
        Dim cLIINIParameter As ObjectParameter = If(cLIINI IsNot Nothing, New ObjectParameter("CLIINI", cLIINI), New ObjectParameter("CLIINI", GetType(String)))
        Dim cLIFINParameter As ObjectParameter = If(cLIFIN IsNot Nothing, New ObjectParameter("CLIFIN", cLIFIN), New ObjectParameter("CLIFIN", GetType(String)))
        Dim aRTINIParameter As ObjectParameter = If(aRTINI IsNot Nothing, New ObjectParameter("ARTINI", aRTINI), New ObjectParameter("ARTINI", GetType(String)))
        Dim aRTFINParameter As ObjectParameter = If(aRTFIN IsNot Nothing, New ObjectParameter("ARTFIN", aRTFIN), New ObjectParameter("ARTFIN", GetType(String)))
        ' None of the eight parameters is an output parameter, so everything the procedure reports
        ' comes back as rows of velvovo_ARM_HistRupturas_Get_Result.
        Return DirectCast(Me, IObjectContextAdapter).ObjectContext.ExecuteFunction(Of velvovo_ARM_HistRupturas_Get_Result)("velvovo_ARM_HistRupturas_Get", dATAINIParameter, dATAFINParameter, vENDINIParameter, vENDFINParameter, cLIINIParameter, cLIFINParameter, aRTINIParameter, aRTFINParameter)
    End Function

End Class
