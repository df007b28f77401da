/// <summary>
/// The add-in's native file dialog (CSelectVaultFileDialog in the native part, which stays out of
/// the build): the event sinks only hold a pointer to it.
/// </summary>
internal struct CSelectVaultFileDialog
{
}
