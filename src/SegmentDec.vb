' Defines the XML shape of a saved MoviClip for XmlSerializer. A MediaMask root holds the movie
' path, a repeat flag and a Segments element, and the Segments list is written as one Segment
' element per clip. Each value lives in a public double-underscore field that carries the XML
' attributes, while the matching XmlIgnore property is what callers use, so each value is written
' once. The Segments and SegmentCollection getters create their lists on first read, so a fresh
' MediaMask can take Segments.Add straight away.
Option Explicit On 
Option Strict On

Imports System.Xml.Serialization

Public Module Declarations
    Public Const SchemaVersion As String = ""
End Module

''' <summary>
''' ArrayList with Segment-typed members on top. The untyped base members stay reachable, so a
''' non-Segment item can still be stored, and reading it through Item then throws
''' InvalidCastException.
''' </summary>
<System.Serializable(), _
 System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Class SegmentCollection
    Inherits System.Collections.ArrayList

    Public Overloads Function Add(ByVal obj As Segment) As Segment
        MyBase.Add(obj)
        Add = obj
    End Function

    ''' <summary>
    ''' Adds a Segment from the constructor, with both Specified flags raised and RepeatNum empty,
    ''' and returns it for the caller to fill in.
    ''' </summary>
    Public Overloads Function Add() As Segment
        Add = Add(New Segment)
    End Function

    Public Overloads Sub Insert(ByVal index As Integer, ByVal obj As Segment)
        MyBase.Insert(index, obj)
    End Sub

    Public Overloads Sub Remove(ByVal obj As Segment)
        MyBase.Remove(obj)
    End Sub

    Default Public Shadows Property Item(ByVal index As Integer) As Segment
        Get
            Item = DirectCast(MyBase.Item(index), Segment)
        End Get
        Set(ByVal Value As Segment)
            MyBase.Item(index) = Value
        End Set
    End Property

End Class

<System.Serializable(), _
 System.Xml.Serialization.XmlRootAttribute([ElementName]:="Segment", IsNullable:=False)> _
Public Class Segment

    ''' <summary>
    ''' XmlSerializer writes this field as Start only while __StartSpecified is True, pairing a
    ''' member with a Boolean named the same plus Specified; on reading it raises that flag when the
    ''' element is present.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), System.Xml.Serialization.XmlElementAttribute([ElementName]:="Start", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="double")> _
    Public __Start As Double
    <System.Xml.Serialization.XmlIgnoreAttribute(), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __StartSpecified As Boolean

    <System.Xml.Serialization.XmlElementAttribute([ElementName]:="Finish", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="double"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __Finish As Double
    <System.Xml.Serialization.XmlIgnoreAttribute(), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __FinishSpecified As Boolean

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), System.Xml.Serialization.XmlElementAttribute([ElementName]:="RepeatNum", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="integer")> _
    Public __RepeatNum As String

    ''' <summary>
    ''' Marked XmlIgnore so Start is not written again beside __Start; the setter raises
    ''' __StartSpecified so the value is emitted from then on.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property Start() As Double
        Get
            Start = __Start
        End Get
        Set(ByVal Value As Double)
            __Start = Value
            __StartSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
            Public Property Finish() As Double
        Get
            Finish = __Finish
        End Get
        Set(ByVal Value As Double)
            __Finish = Value
            __FinishSpecified = True
        End Set
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
     Public Property RepeatNum() As String
        Get
            RepeatNum = __RepeatNum
        End Get
        Set(ByVal Value As String)
            __RepeatNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Both flags start True, so Start and Finish are written even when left at 0, and RepeatNum
    ''' starts as an empty string rather than Nothing.
    ''' </summary>
    Public Sub New()

        Me.__StartSpecified = True

        Me.__FinishSpecified = True

        Me.RepeatNum = String.Empty


    End Sub

End Class

<System.Serializable(), _
 System.Xml.Serialization.XmlRootAttribute([ElementName]:="MediaMask", IsNullable:=False)> _
Public Class MediaMask

    <System.Xml.Serialization.XmlElementAttribute([ElementName]:="FileName", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="string"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __FileName As String

    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), System.Xml.Serialization.XmlElementAttribute([ElementName]:="RepeatPlay", IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified, DataType:="boolean")> _
    Public __RepeatPlay As Boolean
    <System.Xml.Serialization.XmlIgnoreAttribute(), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public __RepeatPlaySpecified As Boolean

    ''' <summary>
    ''' With IsNullable False, a Nothing value here writes no Segments element at all rather than an
    ''' empty or nil one.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), System.Xml.Serialization.XmlElementAttribute([ElementName]:="Segments", Type:=GetType(Segments), IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
    Public __Segments As Segments

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property FileName() As String
        Get
            FileName = __FileName
        End Get
        Set(ByVal Value As String)
            __FileName = Value
        End Set
    End Property
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property RepeatPlay() As Boolean
        Get
            RepeatPlay = __RepeatPlay
        End Get
        Set(ByVal Value As Boolean)
            __RepeatPlay = Value
            __RepeatPlaySpecified = True
        End Set
    End Property
    ''' <summary>
    ''' Creates an empty Segments when the field is Nothing, which is also the state after reading a
    ''' file with no Segments element, so a For Each over this property never meets Nothing.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
   Public Property Segments() As Segments
        Get

            If Me.__Segments Is Nothing Then

                Me.__Segments = New Segments
            End If

            Segments = __Segments

        End Get
        Set(ByVal Value As Segments)
            __Segments = Value
        End Set
    End Property


    Public Sub New()

        Me.FileName = String.Empty

        Me.__RepeatPlaySpecified = True


    End Sub


End Class



<System.Serializable(), _
 System.Xml.Serialization.XmlRootAttribute([ElementName]:="Segments", IsNullable:=False)> _
Public Class Segments

    ''' <summary>
    ''' An XmlElement attribute on a collection field makes the serializer write each item directly
    ''' as a Segment child of Segments, with no wrapping element around the list.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced), System.Xml.Serialization.XmlElementAttribute([ElementName]:="Segment", Type:=GetType(Segment), IsNullable:=False, Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
    Public __SegmentCollection As SegmentCollection

    ''' <summary>
    ''' DispId -4 is the COM number reserved for the enumerator; the method also lets For Each walk
    ''' a Segments object in list order.
    ''' </summary>
    <System.Runtime.InteropServices.DispIdAttribute(-4)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator
        Return Me.SegmentCollection.GetEnumerator
    End Function

    Public Function Add(ByVal obj As Segment) As Segment
        Add = Me.SegmentCollection.Add(obj)
    End Function

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Default Public ReadOnly Property Item(ByVal index As Integer) As Segment
        Get
            Item = Me.SegmentCollection.Item(index)
        End Get
    End Property

    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public ReadOnly Property Count() As Integer
        Get
            Count = Me.SegmentCollection.Count
        End Get
    End Property

    Public Sub Clear()
        Me.SegmentCollection.Clear()
    End Sub

    ''' <summary>
    ''' Removes by reference through ArrayList.Remove, which drops the first matching item, so if
    ''' one instance sits in the list twice the earlier copy goes. An out-of-range index throws
    ''' before anything is removed.
    ''' </summary>
    Public Function Remove(ByVal index As Integer) As Segment
        Dim tmp As Segment = Me.SegmentCollection.Item(index)
        Remove = tmp
        Me.SegmentCollection.Remove(tmp)
    End Function
    Public Sub Remove(ByVal obj As Segment)
        Me.SegmentCollection.Remove(obj)
    End Sub

    ''' <summary>
    ''' Every other member goes through here, so none meets a Nothing list; giving the setter
    ''' Nothing just makes the next read create a new empty one.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnoreAttribute()> _
    Public Property SegmentCollection() As SegmentCollection
        Get

            If Me.__SegmentCollection Is Nothing Then

                Me.__SegmentCollection = New SegmentCollection
            End If

            SegmentCollection = __SegmentCollection

        End Get
        Set(ByVal Value As SegmentCollection)
            __SegmentCollection = Value
        End Set
    End Property

End Class
