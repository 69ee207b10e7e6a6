' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

' The default template of Chart lives in Themes/generic.xaml of this assembly.
<Assembly: ThemeInfo(ResourceDictionaryLocation.None, ResourceDictionaryLocation.SourceAssembly)>
