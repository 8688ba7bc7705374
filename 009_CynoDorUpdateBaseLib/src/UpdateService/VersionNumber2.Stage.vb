' Adds the release stage to VersionNumber2 as a required data-contract member in the generated
' part of the partial class.
Imports CynoDor.Contracts.Update

Namespace UpdateService
#Region "Generated Code"

    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),
     System.Runtime.Serialization.DataContractAttribute(Name:="VersionNumber2", [Namespace]:="http://schemas.datacontract.org/2004/07/CynoDor.UpdateService"),
     System.SerializableAttribute()>
    Partial Public Class VersionNumber2

        Private _StageField As UpdateStage

        <System.Runtime.Serialization.DataMemberAttribute(IsRequired:=True)>
        Public Property _Stage() As UpdateStage
            Get
                Return Me._StageField
            End Get
            Set(value As UpdateStage)
                ' Notifies through RaisePropertyChanged inherited from VersionNumber under the
                ' name _Stage; the read-only Stage property in the other part gets no notification
                ' of its own.
                If (Me._StageField.Equals(value) <> True) Then
                    Me._StageField = value
                    Me.RaisePropertyChanged("_Stage")
                End If
            End Set
        End Property

    End Class

#End Region
End Namespace
