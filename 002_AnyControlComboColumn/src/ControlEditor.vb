' Provides a design-time drop-down editor that lets the user pick a control type by name and turns
' the choice into a value through ControlConverter. EditValue fills a ListBox with the names built
' by AssemblyControlsNames, shows it through the designer's editor service, and converts the
' chosen text with ControlConverter.ConvertFrom. The public AssemblyControlsNames scans the
' Windows Forms assembly first and then the loaded non-framework assemblies. It hands one
' StringCollection to the private overload so that no assembly is scanned twice. Option Compare
' Text makes the = and Select Case string comparisons below case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses")> _
Friend Class ControlEditor
    Inherits UITypeEditor

    ''' <summary>
    ''' The DropDown style makes the property grid show an arrow that calls EditValue.
    ''' </summary>
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' Returns a list of controls which inherits from the control who has the method caller
    ''' </summary> 
    ''' <returns>List(Of String)</returns> 
    ''' <remarks></remarks>
    Public Shared Function AssemblyControlsNames() As List(Of String)
        ' Any exception is reported through _ErrMsg.ErrMsg, and an empty list is returned instead.
        Try
            ' Holds the full names of assemblies already scanned and is shared by every call
            ' below, so each assembly adds its controls once.
            Dim AssembliesList As New System.Collections.Specialized.StringCollection
            ' The Windows Forms assembly is scanned first, so the standard controls head the list.
            Dim aws As System.Reflection.Assembly = Reflection.Assembly.Load(ControlConverter.WinFormsAssemblyName)
            Dim aControls As New List(Of String)
            If Not aws Is Nothing Then
                aControls.AddRange(AssemblyControlsNames(aws, AssembliesList))

            End If

            For Each aws In My.Application.Info.LoadedAssemblies
                ' Takes the text before the first comma, dot or space, so "System.Drawing, …"
                ' gives "System".
                Dim l As String = aws.FullName.Substring(0, aws.FullName.IndexOfAny({","c, "."c, " "c}))

                Select Case l
                    ' The empty case skips framework, core and host assemblies.
                    Case "Microsoft", "System", "mscorlib", "vshost-clr2", "Accessibility"
                    Case Else
                        aControls.AddRange(AssemblyControlsNames(aws, AssembliesList))
                End Select
            Next

            ' The blocks are joined in scan order, and each block is sorted on its own, so the
            ' whole list is not sorted.
            Return aControls

        Catch ex As Exception

            _ErrMsg.ErrMsg(ex)

            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Get the List of controls wich inherits of de the Assembly where the method is implemented
    ''' usally you will pass data by reflection
    ''' </summary>
    ''' <param name="vAssembly"></param>
    ''' <param name="AssembliesList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function AssemblyControlsNames(ByVal vAssembly As System.Reflection.Assembly, Optional ByVal AssembliesList As System.Collections.Specialized.StringCollection = Nothing) As List(Of String)
        Try
            ' A missing collection is replaced with a new one, so the skip check below works on
            ' the first call.
            If AssembliesList Is Nothing Then AssembliesList = New System.Collections.Specialized.StringCollection

            Dim lista As New List(Of String)
            ' A null assembly, or one already recorded, adds nothing.
            If vAssembly Is Nothing OrElse AssembliesList.Contains(vAssembly.FullName) Then Return lista

            AssembliesList.Add(vAssembly.FullName)

            Dim aTypes() As Type
            ' If GetTypes throws, for example because a type cannot load, the handler below
            ' returns an empty list for this assembly.
            aTypes = vAssembly.GetTypes()

            For Each iType As Type In aTypes
                Dim add As Boolean = False
                ' Keeps public, visible, non-abstract controls that are not tool strips, tool
                ' strip items or forms, and not marked ToolboxItem(None), with inherited
                ' attributes checked.
                If iType.IsPublic AndAlso GetType(System.Windows.Forms.Control).IsAssignableFrom(iType) _
                        AndAlso iType.IsVisible AndAlso Not GetType(System.Windows.Forms.ToolStripItem).IsAssignableFrom(iType) _
                        AndAlso Not GetType(System.Windows.Forms.ToolStrip).IsAssignableFrom(iType) _
                        AndAlso Not iType.IsAbstract AndAlso Not GetType(System.Windows.Forms.Form).IsAssignableFrom(iType) AndAlso Array.IndexOf(iType.GetCustomAttributes(GetType(System.ComponentModel.ToolboxItemAttribute), True), System.ComponentModel.ToolboxItemAttribute.None) < 0 Then
                    ' A control that also implements IContainer is created through
                    ' ControlConverter.CreateInstance and kept only if the new instance already
                    ' has child controls.
                    If GetType(System.ComponentModel.IContainer).IsAssignableFrom(iType) Then
                        With CType(ControlConverter.CreateInstance(iType), System.Windows.Forms.Control)
                            If .Controls.Count > 0 Then add = True
                        End With
                    Else
                        add = True
                    End If
                    ' These name rules run after the type checks and can still drop a type that
                    ' passed them.
                    If iType.Name.StartsWith("ToolStrip") Then add = False
                    Select Case iType.Name
                        Case "Control", "FlowLayoutPanel", "MdiClient"
                            add = False
                    End Select
                    If add Then

                        ' Standard controls are listed by bare name, others as
                        ' "Name@AssemblyFullName", with the full name for a type outside the
                        ' namespace named after its assembly. This is the text later given to
                        ' ControlConverter.ConvertFrom.
                        If vAssembly.FullName.StartsWith("System.Windows.Forms") Then
                            lista.Add(iType.Name)
                        Else
                            ' For a type MyLib.Widgets.Fancy in assembly MyLib, the namespace
                            ' differs from "MyLib", so the entry is "MyLib.Widgets.Fancy@"
                            ' followed by the assembly full name.
                            lista.Add(If(iType.Namespace = vAssembly.GetName.Name, iType.Name, iType.FullName) + "@" + vAssembly.FullName)
                        End If
                    End If
                End If
            Next

            lista.Sort()
            Return lista
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return New List(Of String)
        End Try

    End Function

    ''' <summary>
    ''' Custom editor object
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="provider"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim windowsEditor As IWindowsFormsEditorService = DirectCast(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        Try
            ' Without the editor service no drop-down can be shown, so the value is kept.
            If windowsEditor Is Nothing Then
                Return value
            End If
            Dim MyDropDown As New ListBox
            MyDropDown.Items.AddRange(AssemblyControlsNames().ToArray)
            Try
                ' Setting ListBox.Text selects the matching item, so the current value is
                ' preselected, and a failure here is ignored.
                MyDropDown.Text = If(value Is Nothing, "", value.ToString)
            Catch ex As Exception 'if the control selected was changed
            End Try

            ' DropDownControl blocks until the drop-down closes, so the text read below is the
            ' user's final choice.
            windowsEditor.DropDownControl(MyDropDown)
            context.OnComponentChanged()

            Dim ctlcnv As New ControlConverter
            Dim ctl = ctlcnv.ConvertFrom(MyDropDown.Text)
            MyDropDown.Dispose()
            ' An empty choice, or text the converter cannot resolve, leaves the original value in
            ' place.
            If ctl Is Nothing Then Return value
            Return ctl
        Catch ex As Exception
            _ErrMsg.ErrMsg(ex)
            Return value
        End Try
    End Function

End Class
