using System;

namespace PeldeRex
{
	/// <summary>
	/// Supplies the application number and check date that GetLicense validates against.
	/// </summary>
	public interface RegInfo
    {
        uint ApplicationNumber
        { get; set; }

        DateTime CheckDate
        { get; set; }
    }
}
