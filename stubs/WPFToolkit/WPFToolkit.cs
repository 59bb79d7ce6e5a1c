// Stand-in for WPFToolkit.dll (the WPF Toolkit, not in the repo nor on the package registry). 007's
// WPFProject copies it from beside the designer into each supervision project (dll\ and Exe\), and
// Save stops its file steps, the Exe\Xaml copy among them, when it is missing. No code calls it: the
// designer's grid is WPF's own DataGrid and the project templates reference nothing of it, so the
// assembly holds no types.
