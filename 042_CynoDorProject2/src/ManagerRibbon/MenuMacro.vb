' Wraps a Macro and its Group and derives what a ribbon menu entry needs: a caption, a command
' name and a comma-separated parameter string. The caption and parameters are computed from the
' macro on every read unless a non-empty value was set explicitly. MergeMe macros are handled
' separately, drawing on the macro's table relation for the caption and parameters, and on the
' lazily deserialized MultiEditorData.
Imports CynoDor.Project.Management.Shared
Imports CynoDor.Project.Management.Shared.Serializer
Imports CynoDor.Project.ManagementData
Imports Microsoft.VisualBasic.CompilerServices

Namespace ManagerRibbon
    Public Class MenuMacro
        Public Property Macro As Macro
        Public Property Group As Group
        Private _MultiEditorData As MultiEditorData
        Private _calingparams As String
        Private _calling As String
        Private _MenuCaption As String

        Public ReadOnly Property MultiEditorData() As MultiEditorData
            Get
                ' Deserialized from Macro.Text on first read and cached, but only for MergeMe
                ' macros. For any other type it stays Nothing, and each read checks again.
                If _MultiEditorData.IsNull() Then
                    If (Macro.Type = MacroTypeEnum.MergeMe) Then
                        _MultiEditorData = MultiEditorData.Deserialize(Macro.Text)
                    End If
                End If
                Return (Me._MultiEditorData)
            End Get
        End Property
        Public ReadOnly Property MacroId As Guid
            Get
                ' Without a macro, a fresh random Guid is returned, so two reads give different
                ' ids.
                If Macro.IsNull() Then
                    Return Guid.NewGuid()
                End If
                Return Macro.MacroID
            End Get
        End Property
        Public ReadOnly Property AppName As String
            Get
                Return System.IO.Path.GetFileName(Group.ApplicationFileName)
            End Get
        End Property

        ''' <summary>
        ''' Within this class, the relation getters below are read only on the MergeMe paths,
        ''' through CallingParametersMe and MenuCaption.
        ''' </summary>
        Public ReadOnly Property LinkTyp As String
            Get
                Return Macro.TableRelation.RelationType
            End Get
        End Property

        Public ReadOnly Property SourceColumn As String
            Get
                Return Macro.TableRelation.SourceColumn
            End Get
        End Property

        Public ReadOnly Property DestColumn As String
            Get
                Return Macro.TableRelation.DestinationColumn
            End Get
        End Property
        Public ReadOnly Property DestinationTable As Table
            Get
                Return Macro.TableRelation.DestinationTable
            End Get
        End Property
        Public ReadOnly Property SourceTable As Table
            Get
                Return Macro.TableRelation.SourceTable
            End Get
        End Property
        Public Property CallingParameters As String
            Get
                ' When nothing has been set, the string is rebuilt on each read. MergeMe delegates
                ' to CallingParametersMe, and any other type yields type name, id and macro name.
                ' For example, a type named X with macro name Report gives "X,<guid>,Report", and
                ' a macro without a type gives ",<guid>,Report".
                If (_calingparams.IsNullOrEmpty()) Then

                    Dim strValue As String = ""
                    If Macro.Type.HasValue Then

                        Select Case Macro.Type.Value

                            Case MacroTypeEnum.MergeMe
                                Return CallingParametersMe()

                            Case Else
                                strValue = Macro.Type.Value.ToString


                        End Select
                    End If

                    Return String.Format("{0},{1},{2}", strValue, Macro.MacroID.ToString(), Macro.Name)

                End If
                Return (Me._calingparams)
            End Get
            Set(value As String)
                _calingparams = value
            End Set
        End Property
        Public ReadOnly Property CallingParametersMe() As String
            Get
                'cynoDor.MacroTyp , CynoDor.MacroGuid(as String), 
                Return String.Format("{0},{1},{2},{3},{4},{5},{6},{7}",
                                  Convert.ToInt32(Macro.Type),
                                  Macro.MacroID.ToString(),
                                  AppName,
                                  SourceTable.DisplayName,
                                  SourceColumn,
                                  DestinationTable.DisplayName,
                                  DestColumn,
                                  LinkTyp)
            End Get

        End Property

        Public Property Calling As String
            Get

                ' Falls back to ExecuteMacro when the value is unset or has been set to an empty
                ' string.
                If (_calling.IsNullOrEmpty()) Then

                    Return "ExecuteMacro"

                End If
                Return (Me._calling)
            End Get
            Set(value As String)
                _calling = value
            End Set
        End Property

        Public Property MenuCaption As String
            Get
                If (_MenuCaption.IsNullOrEmpty()) Then
                    ' MergeMe entries are captioned with the destination table's display name, and
                    ' all others with the macro name.
                    If Macro.Type = MacroTypeEnum.MergeMe Then
                        Return DestinationTable.DisplayName
                    Else
                        Return Macro.Name

                    End If

                End If

                Return (Me._MenuCaption)
            End Get
            Set(value As String)
                Me._MenuCaption = value
            End Set
        End Property
    End Class


End Namespace
