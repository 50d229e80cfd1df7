' Designer-built BaseControl offering subclasses a protected Massnahmeinventar field.
Imports Evdavik.BaseCtrl
Imports Evdavik.Elements.Table
Imports norlebex.Massnahmen

Public Class FormMassnahmeSimulation
    Inherits BaseControl

    Protected mi As Massnahmeinventar

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
