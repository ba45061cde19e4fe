' Keeps a registry of driver nodes keyed by address and creates each node on first request by
' loading its driver assembly through reflection. It also resolves variable addresses to Var
' objects through node, device and var lookups. The VarAddress overloads of Add go through the
' NetConfig overload, so variables with the same node address share one node. A
' ReaderWriterLockSlim guards node lookups, insertion and the online flag, while a separate
' monitor serialises creation. Node notifications reach the public Info and InfoError events
' through delegates that stop forwarding while Dispose runs. Dispose tears down all nodes, in
' parallel where it can, ordered by the disposal times saved from the previous run.
Imports System.Collections.Generic
Imports System.Text
Imports ZabutLegacy.Calcara
Imports System.ComponentModel
Imports CALRAVEL.Globals
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars.Internal

Namespace Nodes
    ''' <summary>
    ''' Owns the nodes it creates: Dispose disposes each of them and then drops the collection.
    ''' </summary>
    Public Class Nodes
        Implements System.Collections.IEnumerable, IDisposable

        ''' <summary>
        ''' Parameterless signature matching Node.Dispose, so the parallel path of Dispose can start
        ''' it with BeginInvoke.
        ''' </summary>
        Delegate Sub NodeDispDel()

        ''' <summary>
        ''' Becomes True once a teardown has finished; it is also set when Dispose runs with
        ''' disposing False.
        ''' </summary>
        Private _disposed As Boolean = False
        ''' <summary>
        ''' True only while Dispose is running. It blocks re-entrant Dispose calls and event
        ''' forwarding, and the Finally in Dispose clears it.
        ''' </summary>
        Private _disposeRequested As Boolean = False

        Private _bTracing As Boolean
        Private _online As Boolean
        ''' <summary>
        ''' VB Collection keyed by node address. Its indexes start at 1, which Dispose relies on
        ''' when it reads the first node.
        ''' </summary>
        Private _collNodes As Collection
        Private _priority As System.Threading.ThreadPriority = Threading.ThreadPriority.Normal
        ''' <summary>
        ''' Receives only the vars added through the overload that takes VarGenericParameters.
        ''' </summary>
        Private _vars As Vars.Vars
        ''' <summary>
        ''' Guards the _online flag plus lookups in and insertion into _collNodes.
        ''' </summary>
        Private _oLock As New System.Threading.ReaderWriterLockSlim()
        ''' <summary>
        ''' Serializes Add, so one address gets one node.
        ''' </summary>
        Private ReadOnly _oAddLock As New Object()
        'giusto per tentar di moderare l'uso della cpu, in rete, quando dal driver mi si chiede di fare più nodi in sequenza
        'invece di eseguirlo subito fisso un intervallo
        Private _DelayCount As Integer = 0

#Region "Eventi"
        Private _dInfoError As d_InfoError
        Private _dInfo As d_Info

        ''' <summary>
        ''' Handlers live in an EventHandlerList under the string keys below instead of in backing
        ''' delegate fields; the custom events add to it and remove from it.
        ''' </summary>
        Private _events As New ComponentModel.EventHandlerList()
        'chiave
        Private Const _infoErrorEventKey As String = "InfoErrorEvent"
        Private Const _infoEventKey As String = "InfoEvent"

        Public Custom Event InfoError As EventHandler(Of InfoErrorEventArgs)
            AddHandler(ByVal value As EventHandler(Of InfoErrorEventArgs))
                _events.AddHandler(_infoErrorEventKey, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler(Of InfoErrorEventArgs))
                _events.RemoveHandler(_infoErrorEventKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InfoErrorEventArgs)
                ' Fetches the combined handler stored for the key (Nothing if none) and passes it,
                ' with the sender and args, to InvocationHelper.
                InvocationHelper(Of EventHandler(Of InfoErrorEventArgs)).Invoke(CType(_events(_infoErrorEventKey), EventHandler(Of InfoErrorEventArgs)), New Object() {sender, e})
            End RaiseEvent
        End Event

        Public Custom Event Info As EventHandler(Of InfoNodeEventArgs)
            AddHandler(ByVal value As EventHandler(Of InfoNodeEventArgs))
                _events.AddHandler(_infoEventKey, value)
            End AddHandler
            RemoveHandler(ByVal value As EventHandler(Of InfoNodeEventArgs))
                _events.RemoveHandler(_infoEventKey, value)
            End RemoveHandler
            RaiseEvent(ByVal sender As Object, ByVal e As InfoNodeEventArgs)
                InvocationHelper(Of EventHandler(Of InfoNodeEventArgs)).Invoke(CType(_events(_infoEventKey), EventHandler(Of InfoNodeEventArgs)), New Object() {sender, e})
            End RaiseEvent
        End Event

        ''' <summary>
        ''' Delegates bound in the constructor to OnInfoError_Proc and OnInfo_Proc; calling them
        ''' raises this collection's events.
        ''' </summary>
        Public ReadOnly Property OnInfoError As d_InfoError
            Get
                Return _dInfoError
            End Get
        End Property
        Public ReadOnly Property OnInfo As d_Info
            Get
                Return _dInfo
            End Get
        End Property

        Private Sub OnInfoError_Proc(ByVal sender As Object, ByVal e As InfoErrorEventArgs)
            ' Notifications that arrive while Dispose is running are dropped.
            If _disposeRequested Then Exit Sub
            RaiseEvent InfoError(sender, e)
        End Sub
        Private Sub OnInfo_Proc(ByVal sender As Node, ByVal e As InfoNodeEventArgs)
            If _disposeRequested Then Exit Sub
            RaiseEvent Info(sender, e)
        End Sub
#End Region

        Public Property Tracing As Boolean
            Get
                Return _bTracing
            End Get
            Set(ByVal Value As Boolean)
                _bTracing = Value
            End Set
        End Property
        Public Sub TracingShowTags()
        End Sub

        ''' <summary>
        ''' Stores the priority for nodes created later and applies it straight away to every
        ''' existing node.
        ''' </summary>
        Public WriteOnly Property Priority As System.Threading.ThreadPriority
            Set(ByVal Value As System.Threading.ThreadPriority)
                _priority = Value
                For Each oNode As Node In _collNodes
                    oNode.Priority = Value
                Next
            End Set
        End Property
        ''' <summary>
        ''' The getter reads the flag under the read lock. The setter writes it under the write
        ''' lock, then passes the value on to each node after releasing the lock.
        ''' </summary>
        Public Property Online As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    Online = _online
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(ByVal Value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    _online = Value
                Finally
                    _oLock.ExitWriteLock()
                End Try
                Dim oNode As Node
                For Each oNode In _collNodes
                    oNode.Online = Value
                Next
            End Set
        End Property

        ''' <summary>
        ''' Returns the node registered for the config's address and creates and registers it on
        ''' first request. TheNetConfig is normalised in place (ByRef) before the key is derived.
        ''' Holding _oAddLock across the whole check-then-create stops two threads from building
        ''' nodes for the same address.
        ''' </summary>
        Public Function Add(ByRef TheNetConfig As Drivers.NetConfig) As Node
            Dim oType As Type = Nothing
            Dim oNode As Node = Nothing

            Try
                Lang.NetConfigNormalize(TheNetConfig)
                SyncLock _oAddLock
                With TheNetConfig
                    ' The existing-node check finds a match only when this key equals the
                    ' oNode.Address used as the key at insertion.
                    Dim sKey As String = Lang.NodeGetAddress(TheNetConfig)
                    'se il nodo esiste già lo restituisco
                    If _collNodes.Contains(sKey) Then
                        Add = CType(_collNodes(sKey), Node)
                        Exit Function
                    End If

                    Try
                        ' Path and file name are joined directly, so FilePath needs its trailing
                        ' separator.
                        Dim oAsm = ZabutLegacy.Calcara.AssemblyEx.LoadAssembly(TheNetConfig.Assembly.FilePath & TheNetConfig.Assembly.FileName)
                        ' The driver assembly must contain exactly one type inheriting from Node;
                        ' finding none or several is rejected.
                        Dim Nodes As Generic.List(Of Type) = AssemblyEx.FindAnyObjectInheritingFrom(oAsm, "Node")
                        If Nodes.Count <> 1 Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNSUPPORTED_DRIVER)
                        oType = Nodes.Item(0)
                        oNode = oAsm.CreateInstance(oType.FullName, True, Reflection.BindingFlags.Default, Nothing, Nothing, Nothing, Nothing)
                    Catch ex As Exception
                        ' Every load or creation failure, including the count check above, is
                        ' rethrown as ERR_UNSUPPORTED_DRIVER with the original message appended
                        ' after " - ".
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNSUPPORTED_DRIVER, ex)
                    End Try

                    'per parallelizzare i nodi soffro perchè difficilmente li faccio scrivere/leggere nello stesso momento
                    oNode.Delay = 100 + _DelayCount * 500
                    ' Staggered start delays: the first node gets 100 ms, the second 600 ms, the
                    ' third 1100 ms.
                    _DelayCount += 1

                    ' Init receives this collection and the normalised config before the node is
                    ' added, so lookups never return a node that has not been initialised.
                    oNode.Init(Me, TheNetConfig)
                    oNode.Priority = Me._priority
                    _oLock.EnterWriteLock()
                    Try
                        ' Only this insertion takes the write lock; readers wait for this step
                        ' alone, not for the slower assembly loading.
                        _collNodes.Add(oNode, oNode.Address)
                    Finally
                        _oLock.ExitWriteLock()
                    End Try
                    ' The node takes the collection's current online state once it is in the
                    ' collection.
                    oNode.Online = Me._online
                End With
                End SyncLock
            Catch  'to caller
                ' Rethrows unchanged and keeps the original stack trace.
                Throw
            End Try
            Add = oNode
        End Function 'Add

        ''' <summary>
        ''' Gets or creates the node for the address's config, lets that node's devices add the
        ''' address, marks the device connected and looks up the Var by its full address. A failed
        ''' lookup becomes ERR_UNSUPPORTED_VAR with the address in its message. Failures in creating
        ''' the node or device pass through unchanged.
        ''' </summary>
        Public Function Add(ByRef TheVarAddress As Vars.VarAddress) As Vars.Var
            Dim oDevice As Device
            Add = Nothing
            Try
                ' Normalises the VarAddress's own config in place; the nested Add normalises it a
                ' second time.
                Lang.NetConfigNormalize(TheVarAddress.NetConfig)
                oDevice = Add(TheVarAddress.NetConfig).Devices.Add(TheVarAddress)
                oDevice.Connected = True
                Try
                    Add = oDevice.Vars.Item(TheVarAddress.FullAddress)
                Catch ex As Exception
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNSUPPORTED_VAR, TheVarAddress.FullAddress)
                End Try
            Catch 'to caller
                Throw
            End Try
        End Function 'Add
        ''' <summary>
        ''' Follows the same path as the overload above but also passes the generic parameters to
        ''' the device and, through iVarToDriver, to the Var. It then registers the Var in the
        ''' node's Vars and in this collection's Vars. A failed cast or registration is reported as
        ''' ERR_UNSUPPORTED_VAR, the same as a missing Var.
        ''' </summary>
        Public Function Add(ByRef TheVarAddress As Vars.VarAddress, ByVal TheVarGenericParameters As VarGenericParameters) As Var
            Add = Nothing
            Dim oNode As Node = Nothing
            Dim oDevice As Device
            Try
                Lang.NetConfigNormalize(TheVarAddress.NetConfig)
                oNode = Add(TheVarAddress.NetConfig)
                oDevice = oNode.Devices.Add(TheVarAddress, TheVarGenericParameters)
                oDevice.Connected = True

                Dim oVar As Var
                Try
                    oVar = oDevice.Vars.Item(TheVarAddress.FullAddress)
                    CType(oVar, iVarToDriver).SetVarGenericParameters(TheVarGenericParameters)
                    oNode.Vars.Add(oVar)
                    _vars.Add(oVar)
                    Add = oVar
                Catch ex As Exception
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNSUPPORTED_VAR, TheVarAddress.FullAddress)
                End Try
            Catch
                Throw
            End Try
        End Function

        Public Function Contains(ByVal TheAddress As String) As Boolean
            _oLock.EnterReadLock()
            Try
                Return _collNodes.Contains(TheAddress)
            Finally
                _oLock.ExitReadLock()
            End Try
        End Function

        ''' <summary>
        ''' Read-locked lookup; an unknown address raises the Collection's own exception rather than
        ''' returning Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal TheAddress As String) As Node
            Get
                _oLock.EnterReadLock()
                Try
                    Item = CType(_collNodes.Item(TheAddress), Node)
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' The read lock covers only getting the enumerator; the iteration itself runs after the
        ''' lock is released.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            _oLock.EnterReadLock()
            Try
                GetEnumerator = _collNodes.GetEnumerator()
            Finally
                _oLock.ExitReadLock()
            End Try
        End Function 'System.Collections.IEnumerable.GetEnumerator

        Public ReadOnly Property Vars As Vars.Vars
            Get
                Return _vars
            End Get
        End Property

        ''' <summary>
        ''' Binds the forwarding delegates and creates empty node and var collections; nodes are
        ''' added only through Add.
        ''' </summary>
        Public Sub New()

            _dInfo = New d_Info(AddressOf OnInfo_Proc)
            _dInfoError = New d_InfoError(AddressOf OnInfoError_Proc)
            _collNodes = New Collection
            _vars = New Vars.Vars
        End Sub
#Region "IDisposable Support"
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Disposes every node, then drops the collection. Nodes are disposed in parallel when the
        ''' first node's driver does not do network scanning and there are several nodes and several
        ''' processors; otherwise they are disposed one by one with a 1 ms pause. Exceptions are
        ''' logged and rethrown with a "Nodes Dispose: " prefix.
        ''' </summary>
        Private Sub Dispose(disposing As Boolean)
            ' A second call made while the first is still running returns at once. Because the
            ' Finally clears the flag, a later call goes on to the _disposed check.
            If _disposeRequested Then Exit Sub
            _disposeRequested = True
            Try
                If Not _disposed Then
                    If disposing Then
                        Dim isSerialScan As Boolean = True
                        If _collNodes IsNot Nothing Then
                            ' Only the first node (Collection index 1) decides the strategy; a
                            ' driver that does network scanning forces sequential disposal.
                            If _collNodes.Count > 0 AndAlso CType(_collNodes.Item(1), Node).Driver.IsNetScan Then
                                isSerialScan = False
                            End If
                            If isSerialScan AndAlso Environment.ProcessorCount > 1 AndAlso _collNodes.Count > 1 Then
                                Try
                                    Dim dPConc As New Generic.Dictionary(Of String, IAsyncResult)
                                    Dim lNodes As New Generic.List(Of Node)
                                    ' File beside the assembly holding each node's disposal time
                                    ' from the previous parallel dispose; it is rewritten at the
                                    ' end of this one.
                                    Dim sDocPath As String = GlobalFunctions.GetAssemblyDirectory() & "\CALRAVEL.DisposeTime.txt"
                                    If IO.File.Exists(sDocPath) Then
                                        ' The same separator that the save step below writes, so
                                        ' each line splits into an address and a number of
                                        ' milliseconds.
                                        Dim sSep() As String = {";_;_;_;_;_;"}
                                        Dim sTimes() As String = IO.File.ReadAllLines(sDocPath)
                                        If sTimes.Length > 0 Then
                                            Dim slTime As New Generic.SortedList(Of String, Double)
                                            Dim slINode As New Generic.SortedList(Of Double, Node)
                                            For i As Integer = 0 To sTimes.Length - 1
                                                ' Lines no longer than the 11-character separator
                                                ' cannot hold both fields, so they are skipped.
                                                If sTimes(i).Length > 11 Then
                                                    Dim toks As String() = sTimes(i).Split(sSep, StringSplitOptions.RemoveEmptyEntries)
                                                    Dim sAddr As String = toks(0)
                                                    Dim t As Double = Convert.ToDouble(toks(1))
                                                    ' For a repeated address, the first time read is
                                                    ' kept and the repeat is only logged.
                                                    If slTime.ContainsKey(sAddr) Then 'non dovrebbe mai capitare
                                                        LogWithSizeControlTimeCR("Nodes Dispose: slTime.Add chiave già presente " & sAddr)
                                                        'non dovrebbe mai accadere ma il file di scrittura dei tempi potrebbe essere stato impropriamente editato
                                                    Else
                                                        slTime.Add(sAddr, t)
                                                    End If
                                                End If
                                            Next
                                            Dim oNode As Node
                                            'indicizzazione
                                            For Each oNode In _collNodes
                                                ' Nodes with no recorded time get 0 and are disposed
                                                ' first; the SortedList orders the rest by ascending
                                                ' past duration.
                                                Dim t As Double = 0.0
                                                If slTime.ContainsKey(oNode.Address) Then
                                                    t = slTime(oNode.Address)
                                                End If
                                                If slINode.ContainsKey(t) Then
                                                    'dovrebbe essere recuperabile ma il frutto dell'editing
                                                    While slINode.ContainsKey(t)
                                                        t += 0.001
                                                    End While
                                                End If
                                                slINode.Add(t, oNode)
                                            Next
                                            lNodes = New Generic.List(Of Node)(slINode.Values)
                                            'creata e riempita lNodes con i nodi nell'ordine adeguato
                                        End If
                                    End If
                                    ' With no usable history, nodes are disposed in collection
                                    ' order.
                                    If lNodes.Count = 0 Then
                                        'mancano gli elementi (primo accesso al programma, o è stato cancellato)
                                        Dim oNode As Node
                                        For Each oNode In _collNodes
                                            lNodes.Add(oNode)
                                        Next
                                    End If
                                    Dim dStartTime As New Generic.Dictionary(Of String, DateTime)
                                    Dim dTime As New Generic.Dictionary(Of String, Double)
                                    For Each oNode As Node In lNodes
                                        ' Keeps at most ProcessorCount disposals running. It polls
                                        ' the pending ones every 1 ms, removes those that have
                                        ' completed and records their elapsed milliseconds.
                                        ' Example: with 4 processors and 6 nodes, the first four
                                        ' start at once and the fifth waits until one of them
                                        ' finishes.
                                        While dPConc.Count >= Environment.ProcessorCount
                                            Dim keys As New Generic.List(Of String)(dPConc.Keys)
                                            For Each key As String In keys
                                                If dPConc(key).IsCompleted Then
                                                    dPConc.Remove(key)
                                                    If dStartTime.ContainsKey(key) Then
                                                        Dim t As TimeSpan = DateTime.Now - dStartTime(key)
                                                        If dTime.ContainsKey(key) Then
                                                            LogWithSizeControlTimeCR("Nodes Dispose: dTime.Add chiave già presente " & key)
                                                        Else
                                                            dTime.Add(key, t.TotalMilliseconds)
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            Threading.Thread.Sleep(1)
                                        End While
                                        ' Starts Node.Dispose asynchronously on a thread-pool
                                        ' thread; completion is seen only by polling IsCompleted.
                                        Dim ar As IAsyncResult = (New NodeDispDel(AddressOf oNode.Dispose)).BeginInvoke(Nothing, Nothing)
                                        ' Tracking is keyed by address; for a repeated address the
                                        ' result is not tracked and the repeat is logged.
                                        If dPConc.ContainsKey(oNode.Address) Then
                                            LogWithSizeControlTimeCR("Nodes Dispose: l.Add chiave già presente " & oNode.Address)
                                        Else
                                            dPConc.Add(oNode.Address, ar)
                                        End If
                                        If dStartTime.ContainsKey(oNode.Address) Then
                                            LogWithSizeControlTimeCR("Nodes Dispose: dStartTime.Add chiave già presente " & oNode.Address)
                                        Else
                                            dStartTime.Add(oNode.Address, DateTime.Now)
                                        End If
                                    Next
                                    'attendo la terminazione dei thread rimanenti, se ho trattato correttamente dPConc
                                    While dPConc.Count > 0
                                        Dim keys As New Generic.List(Of String)(dPConc.Keys)
                                        For Each key As String In keys
                                            If dPConc(key).IsCompleted Then
                                                dPConc.Remove(key)
                                                If dStartTime.ContainsKey(key) Then
                                                    Dim t As TimeSpan = DateTime.Now - dStartTime(key)
                                                    If dTime.ContainsKey(key) Then
                                                        LogWithSizeControlTimeCR("Nodes Dispose: dTime.Add chiave già presente " & key)
                                                    Else
                                                        dTime.Add(key, t.TotalMilliseconds)
                                                    End If
                                                End If
                                            End If
                                        Next
                                        Threading.Thread.Sleep(1)
                                    End While
                                    'salva dTime
                                    Dim sb As New StringBuilder
                                    ' Writes one line per node: address, separator, elapsed
                                    ' milliseconds, the format the reader above expects next time.
                                    For Each sKey As String In dTime.Keys
                                        sb.Append(sKey)
                                        sb.Append(";_;_;_;_;_;")
                                        sb.Append(dTime(sKey))
                                        sb.Append(vbCrLf)
                                    Next
                                    ' Overwrites the previous file, since append is False.
                                    My.Computer.FileSystem.WriteAllText(sDocPath, sb.ToString(), False)
                                Catch Aex As Exception
                                    ' Wrapped with this prefix; the outer handler then logs it and
                                    ' wraps it again.
                                    Throw New Exception("DisposeInParallelo: " & Aex.Message, Aex)
                                Finally
                                    ' Runs after success as well, so each node's Dispose is called
                                    ' a second time here and Node.Dispose has to tolerate repeat
                                    ' calls. A failure on one node is logged and the loop moves on
                                    ' to the next.
                                    Try
                                        Dim oNode As Node
                                        For Each oNode In _collNodes
                                            Try
                                                oNode.Dispose()
                                            Catch ex As Exception
                                                LogWithSizeControlTimeCR("oNode.Dispose(): " & oNode.Address & " " & ex.Message)
                                            End Try
                                            Threading.Thread.Sleep(1)
                                        Next
                                        _collNodes = Nothing
                                    Catch ex As Exception
                                    End Try
                                End Try
                            Else
                                ' Sequential path with 1 ms between nodes; an exception from any
                                ' node stops the loop and goes to the outer handler.
                                For Each oNode As Node In _collNodes
                                    oNode.Dispose()
                                    Threading.Thread.Sleep(1)
                                Next
                            End If
                        End If
                        _collNodes = Nothing
                    End If
                End If
                ' Also set when disposing is False or when the collection is already Nothing.
                _disposed = True
            Catch aex As Exception
                LogWithSizeControlTimeCR("Nodes Dispose: " & aex.Message)
                Throw New Exception("Nodes Dispose: " & aex.Message, aex)
            Finally
                ' Cleared on failure too, so event forwarding resumes, and because _disposed stays
                ' False after a failure, Dispose can run again.
                _disposeRequested = False
            End Try
        End Sub

        ''' <summary>
        ''' Off by default; the diagnostics from Dispose are written only after Log is set to True.
        ''' </summary>
        Private _Log As Boolean = False
        Public Property Log() As Boolean
            Get
                Return _Log
            End Get
            Set(Value As Boolean)
                _Log = Value
            End Set
        End Property
        ''' <summary>
        ''' Writes only when Log is True, to CALRAVEL.txt beside the assembly.
        ''' </summary>
        Sub LogWithSizeControlTimeCR(ByVal text As String)
            If _Log Then
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(GlobalFunctions.GetAssemblyDirectory() & "\CALRAVEL.txt", text)
            End If
        End Sub
#End Region ' IDisposable Support

    End Class 'Nodes
End Namespace
