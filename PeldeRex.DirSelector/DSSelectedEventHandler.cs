/*
 * Gives the handler signature for the Selected event of the selector.
 */
namespace PeldeRex.DirSelector
{
  public delegate void DSSelectedEventHandler(object sender, DSSelectEventArgs e);
}
