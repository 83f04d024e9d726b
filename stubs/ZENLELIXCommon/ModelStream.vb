' Stand-in for the maker's common library ZENLELIX.ZENLELIXCommon: model base classes and tagged streams.

''' <summary>Reads tagged values back in the order they were written.</summary>
Public Interface IStreamRead
    Sub ReadStart()
    Sub ReadEnd()
    Sub Read(ByVal inTag As String, ByRef outValue As Integer)
    Sub Read(ByVal inTag As String, ByRef outValue As Double)
    Sub Read(ByVal inTag As String, ByRef outValue As String)
    Sub Read(ByVal inTag As String, ByRef outValue As Boolean)
End Interface

''' <summary>Writes tagged values; WriteStart/WriteEnd bracket one object's data.</summary>
Public Interface IStreamWrite
    Sub WriteStart(ByVal inTypeName As String)
    Sub WriteEnd()
    Sub Write(ByVal inTag As String, ByVal inValue As Integer)
    Sub Write(ByVal inTag As String, ByVal inValue As Double)
    Sub Write(ByVal inTag As String, ByVal inValue As String)
    Sub Write(ByVal inTag As String, ByVal inValue As Boolean)
    ''' <summary>Writes the object's type name under inTag, then the object's own data.</summary>
    Sub Write(ByVal inTag As String, ByVal inValue As cModelBase)
End Interface

''' <summary>An object that reads and writes itself on a stream.</summary>
Public Interface IStreamReadWrite
    Sub ReadSelf(ByVal stream As IStreamRead)
    Sub WriteSelf(ByVal stream As IStreamWrite)
End Interface

''' <summary>A lightweight item (often a Structure) that reads and writes itself on a stream.</summary>
Public Interface IFileIO
    Function Initialize() As Boolean
    ReadOnly Property CanSkip() As Boolean
    ReadOnly Property ClassID() As String
    Sub ReadSelf(ByVal stream As IStreamRead)
    Sub WriteSelf(ByVal stream As IStreamWrite)
End Interface

''' <summary>
''' Base of model objects: identity (Guid), Alive flag, initialization, cloning and stream I/O
''' through the overridable ReadSelf/WriteSelf.
''' </summary>
Public MustInherit Class cModelBase

    Private Const s_ClassVersion As Integer = 1
    Private m_Guid As String
    Private m_Alive As Boolean

    Public Sub New(ByVal DoInitialize As Boolean)
        If DoInitialize Then Initialize()
    End Sub

    ''' <summary>Sets the default state, then the model-dependent items.</summary>
    Public Overridable Sub Initialize()
        InitializeMeFrom(Nothing)
        InitializeModelDependentItems()
    End Sub

    ''' <summary>
    ''' Copies the state of value; Nothing (or another type) gives the defaults. Overrides call the
    ''' base first.
    ''' </summary>
    Protected Overridable Sub InitializeMeFrom(ByVal value As cModelBase)
        If value Is Nothing Then
            m_Guid = System.Guid.NewGuid().ToString()
            m_Alive = True
        Else
            m_Guid = value.m_Guid
            m_Alive = value.m_Alive
        End If
    End Sub

    ''' <summary>Hook for items that depend on the current object model.</summary>
    Protected Overridable Sub InitializeModelDependentItems()
    End Sub

    ''' <summary>Checks and repairs the state after reading; the base gives a missing Guid a new value.</summary>
    Public Overridable Sub CheckSelf()
        If String.IsNullOrEmpty(m_Guid) Then m_Guid = System.Guid.NewGuid().ToString()
    End Sub

    ''' <summary>A shallow copy; derived classes return a full copy through their copy constructor.</summary>
    Public Overridable Function Clone() As cModelBase
        Return DirectCast(Me.MemberwiseClone(), cModelBase)
    End Function

    ''' <summary>Reads the object from stream (ReadSelf), then checks it.</summary>
    Public Sub Read(ByVal stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        ReadSelf(stream)
        CheckSelf()
    End Sub

    Public Sub Write(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        WriteSelf(stream)
    End Sub

    Protected Overridable Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        Dim version As Integer
        stream.ReadStart()
        stream.Read("s_ClassVersion", version)
        If version <= 0 OrElse version > s_ClassVersion Then Throw New cException(cException.eType.IncompatibleVersion)
        stream.Read("Guid", m_Guid)
        stream.Read("Alive", m_Alive)
        stream.ReadEnd()
    End Sub

    Protected Overridable Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        stream.WriteStart(GetType(cModelBase).Name)
        stream.Write("s_ClassVersion", s_ClassVersion)
        stream.Write("Guid", If(m_Guid, ""))
        stream.Write("Alive", m_Alive)
        stream.WriteEnd()
    End Sub

    <System.ComponentModel.Browsable(False)>
    Public Property Alive() As Boolean
        Get
            Return m_Alive
        End Get
        Set(ByVal value As Boolean)
            m_Alive = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property Guid() As String
        Get
            Return m_Guid
        End Get
        Set(ByVal value As String)
            m_Guid = value
        End Set
    End Property

End Class

''' <summary>A model object with a name.</summary>
Public MustInherit Class cModelNamed
    Inherits cModelBase

    Private Const s_ClassVersion As Integer = 1
    Private m_Name As String

    Public Sub New(ByVal DoInitialize As Boolean)
        MyBase.New(DoInitialize)
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim that As cModelNamed = TryCast(value, cModelNamed)
        If that Is Nothing Then
            m_Name = ""
        Else
            m_Name = that.m_Name
        End If
    End Sub

    Protected Overrides Sub ReadSelf(ByVal stream As IStreamRead)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        Dim version As Integer
        stream.ReadStart()
        stream.Read("s_ClassVersion", version)
        If version <= 0 OrElse version > s_ClassVersion Then Throw New cException(cException.eType.IncompatibleVersion)
        MyBase.ReadSelf(stream)
        stream.Read("Name", m_Name)
        stream.ReadEnd()
    End Sub

    Protected Overrides Sub WriteSelf(ByVal stream As IStreamWrite)
        If stream Is Nothing Then Throw New cException(cException.eType.NullStream)
        stream.WriteStart(GetType(cModelNamed).Name)
        stream.Write("s_ClassVersion", s_ClassVersion)
        MyBase.WriteSelf(stream)
        stream.Write("Name", If(m_Name, ""))
        stream.WriteEnd()
    End Sub

    <System.ComponentModel.Browsable(False)>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal value As String)
            m_Name = value
        End Set
    End Property

End Class

''' <summary>A model that holds its database units.</summary>
Public Class cModel
    Inherits cModelNamed

    Private m_DatabaseUnits As cUnits

    ''' <summary>inDatabaseUnits (copied) are kept through Initialize; Nothing gives the default units.</summary>
    Public Sub New(ByVal DoInitialize As Boolean, ByVal inDatabaseUnits As cUnits)
        MyBase.New(False)
        m_DatabaseUnits = New cUnits(inDatabaseUnits)
        If DoInitialize Then Initialize()
    End Sub

    Protected Overrides Sub InitializeMeFrom(ByVal value As cModelBase)
        MyBase.InitializeMeFrom(value)
        Dim that As cModel = TryCast(value, cModel)
        If that IsNot Nothing AndAlso that.m_DatabaseUnits IsNot Nothing Then
            m_DatabaseUnits = New cUnits(that.m_DatabaseUnits)
        ElseIf m_DatabaseUnits Is Nothing Then
            m_DatabaseUnits = New cUnits
        End If
    End Sub

    Public ReadOnly Property DatabaseUnits() As cUnits
        Get
            Return m_DatabaseUnits
        End Get
    End Property

End Class

''' <summary>The application's object model: database units plus the current display unit set.</summary>
Public Class cObjectModel
    Inherits cModel

    Private m_CurrentDisplayUnitSet As cDisplayUnitSet

    Public Sub New(ByVal DoInitialize As Boolean)
        Me.New(DoInitialize, Nothing)
    End Sub

    Public Sub New(ByVal DoInitialize As Boolean, ByVal inDatabaseUnits As cUnits)
        MyBase.New(False, inDatabaseUnits)
        m_CurrentDisplayUnitSet = New cDisplayUnitSet(Me)
        m_CurrentDisplayUnitSet.InitializeDisplayUnitSet()
        If DoInitialize Then Initialize()
    End Sub

    Public ReadOnly Property CurrentDisplayUnitSet() As cDisplayUnitSet
        Get
            Return m_CurrentDisplayUnitSet
        End Get
    End Property

End Class

''' <summary>The list of open object models; Add returns the new model's index.</summary>
Public Class cObjectModels

    Private ReadOnly m_List As New List(Of cObjectModel)

    Public Function Add(ByVal inModel As cObjectModel) As Integer
        m_List.Add(inModel)
        Return m_List.Count - 1
    End Function

    Public Sub Clear()
        m_List.Clear()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_List.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal inIndex As Integer) As cObjectModel
        Get
            Return m_List(inIndex)
        End Get
    End Property

End Class

''' <summary>
''' A concrete tagged stream held in memory. Each WriteStart/WriteEnd pair is a
''' block; Read finds its tag among the values of the current block, so fields written but not
''' read are skipped, and a tag not found leaves the variable unchanged.
''' </summary>
Public Class cTagStream
    Implements IStreamRead, IStreamWrite

    Private Enum eKind
        BlockStart
        BlockEnd
        Value
    End Enum

    Private Structure sEntry
        Public Kind As eKind
        Public Tag As String
        Public Text As String
    End Structure

    Private ReadOnly m_Entries As New List(Of sEntry)
    Private m_Pos As Integer

    ''' <summary>Moves the read position back to the start.</summary>
    Public Sub Rewind()
        m_Pos = 0
    End Sub

#Region "Writing"
    Private Sub Add(ByVal inKind As eKind, ByVal inTag As String, ByVal inText As String)
        Dim e As sEntry
        e.Kind = inKind
        e.Tag = If(inTag, "")
        e.Text = If(inText, "")
        m_Entries.Add(e)
    End Sub

    Public Sub WriteStart(ByVal inTypeName As String) Implements IStreamWrite.WriteStart
        Add(eKind.BlockStart, inTypeName, "")
    End Sub

    Public Sub WriteEnd() Implements IStreamWrite.WriteEnd
        Add(eKind.BlockEnd, "", "")
    End Sub

    Public Sub Write(ByVal inTag As String, ByVal inValue As Integer) Implements IStreamWrite.Write
        Add(eKind.Value, inTag, inValue.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub Write(ByVal inTag As String, ByVal inValue As Double) Implements IStreamWrite.Write
        Add(eKind.Value, inTag, inValue.ToString("R", Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub Write(ByVal inTag As String, ByVal inValue As String) Implements IStreamWrite.Write
        Add(eKind.Value, inTag, inValue)
    End Sub

    Public Sub Write(ByVal inTag As String, ByVal inValue As Boolean) Implements IStreamWrite.Write
        Add(eKind.Value, inTag, If(inValue, "True", "False"))
    End Sub

    Public Sub Write(ByVal inTag As String, ByVal inValue As cModelBase) Implements IStreamWrite.Write
        If inValue Is Nothing Then
            Add(eKind.Value, inTag, "")
        Else
            Add(eKind.Value, inTag, inValue.GetType().AssemblyQualifiedName)
            inValue.Write(Me)
        End If
    End Sub
#End Region

#Region "Reading"
    ''' <summary>Enters the next block.</summary>
    Public Sub ReadStart() Implements IStreamRead.ReadStart
        Dim i As Integer = m_Pos
        While i < m_Entries.Count
            Select Case m_Entries(i).Kind
                Case eKind.BlockStart
                    m_Pos = i + 1
                    Return
                Case eKind.BlockEnd
                    Throw New cException(cException.eType.ReadError)
                Case Else
                    i += 1
            End Select
        End While
        Throw New cException(cException.eType.ReadError)
    End Sub

    ''' <summary>Skips the rest of the current block, including nested blocks, and leaves it.</summary>
    Public Sub ReadEnd() Implements IStreamRead.ReadEnd
        Dim depth As Integer = 0
        While m_Pos < m_Entries.Count
            Dim k As eKind = m_Entries(m_Pos).Kind
            m_Pos += 1
            If k = eKind.BlockStart Then
                depth += 1
            ElseIf k = eKind.BlockEnd Then
                If depth = 0 Then Return
                depth -= 1
            End If
        End While
    End Sub

    ''' <summary>
    ''' Finds the next value tagged inTag in the current block, not entering nested blocks that
    ''' come before it. Returns its text and moves past it, or Nothing when there is none.
    ''' </summary>
    Private Function Find(ByVal inTag As String) As String
        Dim i As Integer = m_Pos
        Dim depth As Integer = 0
        While i < m_Entries.Count
            Dim e As sEntry = m_Entries(i)
            If e.Kind = eKind.BlockStart Then
                ' A block right at the position belongs to the value before it only if read;
                ' values of the current block may follow it, so skip over it.
                depth += 1
            ElseIf e.Kind = eKind.BlockEnd Then
                If depth = 0 Then Return Nothing
                depth -= 1
            ElseIf depth = 0 AndAlso String.Equals(e.Tag, inTag, StringComparison.Ordinal) Then
                m_Pos = i + 1
                Return e.Text
            End If
            i += 1
        End While
        Return Nothing
    End Function

    Public Sub Read(ByVal inTag As String, ByRef outValue As Integer) Implements IStreamRead.Read
        Dim t As String = Find(inTag)
        If t Is Nothing Then Return
        Dim v As Integer
        If Not Integer.TryParse(t, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, v) Then Throw New cException(cException.eType.ReadError)
        outValue = v
    End Sub

    Public Sub Read(ByVal inTag As String, ByRef outValue As Double) Implements IStreamRead.Read
        Dim t As String = Find(inTag)
        If t Is Nothing Then Return
        Dim v As Double
        If Not Double.TryParse(t, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v) Then Throw New cException(cException.eType.ReadError)
        outValue = v
    End Sub

    Public Sub Read(ByVal inTag As String, ByRef outValue As String) Implements IStreamRead.Read
        Dim t As String = Find(inTag)
        If t Is Nothing Then Return
        outValue = t
    End Sub

    Public Sub Read(ByVal inTag As String, ByRef outValue As Boolean) Implements IStreamRead.Read
        Dim t As String = Find(inTag)
        If t Is Nothing Then Return
        Dim v As Boolean
        If Not Boolean.TryParse(t, v) Then Throw New cException(cException.eType.ReadError)
        outValue = v
    End Sub
#End Region

End Class
