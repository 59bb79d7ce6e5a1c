// No ThemeInfo here (it would tell WPF that Themes/Generic.xaml is in this
// assembly): under Mono an assembly attribute from PresentationFramework makes every resource of
// this assembly throw, and with them the supervision project's create and load (006 projects).
