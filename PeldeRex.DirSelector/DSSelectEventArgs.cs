/*
 * Carries one folder choice to Selected handlers as the shell display name, the full path and the
 * drive's volume label, all read-only after construction.
 */
using System;
namespace PeldeRex.DirSelector
{
  public class DSSelectEventArgs : EventArgs
  {
    private string s_Name;
    private string s_Path;
    private string s_Volume;

    public string Name => this.s_Name;

    public string Path => this.s_Path;

    public string Volume => this.s_Volume;

    public DSSelectEventArgs(string Name, string Path, string Volume)
    {
      this.s_Name = Name;
      this.s_Path = Path;
      this.s_Volume = Volume;
    }
  }
}
