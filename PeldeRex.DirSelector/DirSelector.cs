/*
 * Provides a small fixed-size button control that opens the Windows shell folder browser and
 * reports the chosen folder. A click, or any ShowDS overload, reaches p_ShowDS, which fills a
 * BrowseInfo and calls SHBrowseForFolder, while BrowseCallBack preselects the stored initial
 * folder as the dialog starts. When a folder is chosen, p_ShowDS turns the returned item list into
 * a path, asks WMI for that drive's volume name, stores both for the Path and Volume properties
 * and then raises Selected. The initial folder is shared state: a non-empty folder passed to
 * ShowDS replaces it, and later calls reuse it.
 */
using static PeldeRex.ConquestLicenseProvider;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Management;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows.Forms;
namespace PeldeRex.DirSelector
{
  [LicenseProvider(typeof (PeldeRex.ConquestLicenseProvider))]
  public class DirSelector : VALTETIAControl
  {
    private const int BIF_DEFAULT = 0;
    private const int BIF_BROWSEFORCOMPUTER = 4096;
    private const int BIF_BROWSEFORPRINTER = 8192;
    private const int BIF_BROWSEINCLUDEFILES = 16384;
    private const int BIF_BROWSEINCLUDEURLS = 128;
    private const int BIF_DONTGOBELOWDOMAIN = 2;
    private const int BIF_EDITBOX = 16;
    private const int BIF_NEWDIALOGSTYLE = 64;
    private const int BIF_NONEWFOLDERBUTTON = 512;
    private const int BIF_RETURNFSANCESTORS = 8;
    private const int BIF_RETURNONLYFSDIRS = 1;
    private const int BIF_SHAREABLE = 32768;
    private const int BIF_STATUSTEXT = 4;
    private const int BIF_UAHINT = 256;
    private const int BIF_VALIDATE = 32;
    private const int BIF_NOTRANSLATETARGETS = 1024;
    private const int WM_USER = 1024;
    private const int BFFM_INITIALIZED = 1;
    private const int BFFM_SELCHANGED = 2;
    private const int BFFM_SETSTATUSTEXT = 1124;
    private const int BFFM_SETSELECTIONA = 1126;
    private const int BFFM_SETSELECTIONW = 1127;
    private const int MAX_PATH = 256;
    private Button btnDS;
    /// <summary>
    /// Backing delegate for Selected; it stays null until a handler is added.
    /// </summary>
    private DSSelectedEventHandler DSSelectedEvent;
    private Container components = (Container) null;
    /// <summary>
    /// Folder to preselect when the dialog opens; an empty string means no preselection.
    /// </summary>
    private string ms_InitialFolder = "";
    private string ms_Path = "";
    private string ms_Volume = "";
    private ConquestLicence me_Licence = (ConquestLicence) null;

    [DllImport("shell32.dll", CharSet = CharSet.Auto)]
    public static extern IntPtr SHBrowseForFolder(DirSelector.BrowseInfo bi);

    [DllImport("shell32.dll", CharSet = CharSet.Auto)]
    public static extern bool SHGetPathFromIDList(IntPtr pidl, IntPtr pszPath);

    [DllImport("User32.Dll")]
    internal static extern bool SendMessage(IntPtr hwnd, int msg, IntPtr wp, IntPtr lp);

    public DirSelector()
    {
      this.InitializeComponent();
      ((RegInfo) this).ApplicationNumber = 3U;
      ((RegInfo) this).CheckDate = DateTime.Now;
      // Validate throws a LicenseException when no licence is granted, so construction fails
      // instead of returning an unlicensed control.
      this.me_Licence = (ConquestLicence) LicenseManager.Validate(typeof (DirSelector), (object) this);
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (this.me_Licence != null)
        {
          ((License) this.me_Licence).Dispose();
          // Nulled after disposal so a second Dispose call skips the licence.
          this.me_Licence = (ConquestLicence) null;
        }
        if (this.components != null)
          this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.btnDS = new Button();
      this.SuspendLayout();
      this.btnDS.Font = new Font("Tahoma", 8.25f, FontStyle.Bold, GraphicsUnit.Point, (byte) 0);
      this.btnDS.Name = "btnDS";
      this.btnDS.Size = new Size(23, 17);
      this.btnDS.TabIndex = 0;
      this.btnDS.Text = "...";
      this.btnDS.TextAlign = ContentAlignment.BottomCenter;
      this.btnDS.Click += new EventHandler(this.btnDS_Click);
      this.Controls.AddRange(new Control[1]
      {
        (Control) this.btnDS
      });
      this.Font = new Font("Tahoma", 8.25f, FontStyle.Regular, GraphicsUnit.Point, (byte) 0);
      this.Name = nameof (DirSelector);
      this.Size = new Size(23, 17);
      this.Resize += new EventHandler(this.DirSelector_Resize);
      this.ResumeLayout(false);
    }

    /// <summary>
    /// Runs on the dialog's thread while SHBrowseForFolder is open; it acts only on message 1
    /// (BFFM_INITIALIZED) and returns 0 for every message.
    /// </summary>
    protected int BrowseCallBack(IntPtr hWnd, uint Msg, IntPtr lp, IntPtr pData)
    {
      switch (Msg)
      {
        case 1:
          if (this.ms_InitialFolder.Length > 0)
          {
            IntPtr hglobalAuto = Marshal.StringToHGlobalAuto(this.ms_InitialFolder);
            // A wParam of 1 tells the dialog that lParam is a path string and not an item list;
            // 1127 (BFFM_SETSELECTIONW) is sent on NT platforms, where StringToHGlobalAuto yields
            // Unicode, and 1126 (BFFM_SETSELECTIONA) otherwise.
            DirSelector.SendMessage(hWnd, Environment.OSVersion.Platform == PlatformID.Win32NT ? 1127 : 1126, new IntPtr(1), hglobalAuto);
            // SendMessage returns only after the dialog has handled the message, so the string can
            // be freed at once.
            Marshal.FreeHGlobal(hglobalAuto);
            break;
          }
          break;
      }
      return 0;
    }

    private void p_ShowDS(string s_InitialFolder, IntPtr h_Owner)
    {
      // An empty argument keeps the stored folder, so ShowDS() reopens at the last InitialFolder
      // value.
      if (s_InitialFolder.Length > 0)
        this.ms_InitialFolder = s_InitialFolder;
      DirSelector.BrowseInfo bi = new DirSelector.BrowseInfo();
      bi.hWndOwner = h_Owner;
      bi.pIDLRoot = IntPtr.Zero;
      // Buffer of 260 characters that the dialog fills with the chosen item's display name.
      bi.pszDisplayName = Marshal.AllocHGlobal(260 * Marshal.SystemDefaultCharSize);
      bi.lpszTitle = "Click OK to select the highlighted directory.";
      // 515 is BIF_NONEWFOLDERBUTTON (512) + BIF_DONTGOBELOWDOMAIN (2) + BIF_RETURNONLYFSDIRS (1).
      bi.ulFlags = 515U;
      // bi holds this delegate for the whole SHBrowseForFolder call, which keeps it reachable
      // while native code calls back into it.
      bi.lpfnCallback = new DirSelector.BrowseCallBackProc(this.BrowseCallBack);
      bi.lParam = IntPtr.Zero;
      bi.iImage = 0;
      IntPtr pidl = DirSelector.SHBrowseForFolder(bi);
      // A zero item list means the dialog was cancelled; no state changes and Selected is not
      // raised.
      if (pidl != IntPtr.Zero)
      {
        IntPtr num = Marshal.AllocHGlobal(260 * Marshal.SystemDefaultCharSize);
        DirSelector.SHGetPathFromIDList(pidl, num);
        string stringAuto1 = Marshal.PtrToStringAuto(num);
        string pathRoot = System.IO.Path.GetPathRoot(stringAuto1);
        string stringAuto2 = Marshal.PtrToStringAuto(bi.pszDisplayName);
        // The shell allocates the item list with the COM task allocator, so it is released with
        // FreeCoTaskMem.
        if (pidl != IntPtr.Zero)
          Marshal.FreeCoTaskMem(pidl);
        if (num != IntPtr.Zero)
          Marshal.FreeHGlobal(num);
        if (bi != null)
          Marshal.FreeHGlobal(bi.pszDisplayName);
        // Takes the first two characters of the root as the drive, e.g. "C:\" gives
        // Win32_Logicaldisk="C:"; a shorter root, as "/" on Linux, is the drive itself.
        string objectText = "Win32_Logicaldisk=\"" + pathRoot.Substring(0, Math.Min(2, pathRoot.Length)) + "\"";
        ManagementObject managementObject = new ManagementObject(objectText);
        // Reading the property makes WMI fetch the Win32_LogicalDisk instance keyed by the drive,
        // e.g. DeviceID "C:".
        string strValue = ((ManagementBaseObject) managementObject).Properties["Volumename"].Value.ToString();
        ((Component) managementObject).Dispose();
        managementObject = (ManagementObject) null;
        DSSelectEventArgs e = new DSSelectEventArgs(stringAuto2, stringAuto1, strValue);
        // Path and Volume are updated before the event fires, so handlers reading the properties
        // see the new choice.
        this.ms_Path = stringAuto1;
        this.ms_Volume = strValue;
        try
        {
          // The empty catch absorbs any exception from OnSelected, including the one thrown when
          // no handler is attached.
          this.OnSelected(e);
        }
        catch
        {
        }
      }
    }

    private void btnDS_Click(object sender, EventArgs e)
    {
      // The control's own window handle owns the dialog, and the stored initial folder is passed
      // on.
      this.p_ShowDS(this.ms_InitialFolder, this.Handle);
    }

    private void DirSelector_Resize(object sender, EventArgs e)
    {
      // Any resize is undone, keeping the control at 23 by 17, the button's size.
      this.Size = new Size(23, 17);
    }

    public event DSSelectedEventHandler Selected
    {
      // Synchronized accessors lock on the control instance while the delegate is combined or
      // removed.
      [MethodImpl(MethodImplOptions.Synchronized)] add => this.DSSelectedEvent += value;
      [MethodImpl(MethodImplOptions.Synchronized)] remove => this.DSSelectedEvent -= value;
    }

    protected virtual void OnSelected(DSSelectEventArgs e)
    {
      // The delegate is invoked without a null check, so it throws when Selected has no handlers.
      this.DSSelectedEvent((object) this, e);
    }

    public void ShowDS(string s_InitialFolder, IntPtr h_Owner)
    {
      this.p_ShowDS(s_InitialFolder, h_Owner);
    }

    /// <summary>
    /// Opens at the stored InitialFolder, with the given window as owner.
    /// </summary>
    public void ShowDS(IntPtr h_Owner) => this.p_ShowDS("", h_Owner);

    public void ShowDS() => this.p_ShowDS("", this.Handle);

    public string InitialFolder
    {
      get => this.ms_InitialFolder;
      // Takes effect at the next dialog opening.
      set => this.ms_InitialFolder = value;
    }

    public string Path => this.ms_Path;

    public string Volume => this.ms_Volume;

    /// <summary>
    /// Sequential layout follows the native BROWSEINFO structure; being a class, it is passed to
    /// SHBrowseForFolder by reference.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    public class BrowseInfo
    {
      public IntPtr hWndOwner;
      public IntPtr pIDLRoot;
      public IntPtr pszDisplayName;
      public string lpszTitle;
      public uint ulFlags;
      [MarshalAs(UnmanagedType.FunctionPtr)]
      public DirSelector.BrowseCallBackProc lpfnCallback;
      public IntPtr lParam;
      public int iImage;
    }

    /// <summary>
    /// Matches the native browse callback; the last argument receives BrowseInfo.lParam, which
    /// p_ShowDS sets to zero.
    /// </summary>
    public delegate int BrowseCallBackProc(IntPtr hwnd, uint msg, IntPtr lp, IntPtr wp);
  }
}
