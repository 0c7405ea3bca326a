using System;
using Autodesk.AutoCAD.ApplicationServices.Core;


namespace AutoCAD.Extensions.UI.Controls
{
	/// <summary>
	/// AutoCAD tooltips cannot be given new content once they are opened. Unfortunately this 
	/// can cause problems when the tooltip needs to show different content. To circumvent this
	/// issua the tooltip system variable is switched of and an usual tooltip is used. The system
	/// variable is restored when the handle is diposed.
	/// </summary>
	public class ToolTip : System.Windows.Controls.ToolTip, IDisposable
	{
		readonly object tooltipsValue;

		public ToolTip()
		{
			tooltipsValue = Application.GetSystemVariable("TOOLTIPS");
			Application.SetSystemVariable("TOOLTIPS", 0);
		}

		/// <summary>
		/// Update the content. This is done by closing and reopening the tooltip and 
		/// assigning the content to it.
		/// </summary>
		public void UpdateContent(object content)
		{
			IsOpen = false;
			Content = content;
			IsOpen = true;
		}

		/// <summary>
		/// Closes the handle and restores the AutoCAD system variable.
		/// </summary>
		public void Dispose()
		{
			IsOpen = false;
			Application.SetSystemVariable("TOOLTIPS", tooltipsValue);
		}
	}
}
