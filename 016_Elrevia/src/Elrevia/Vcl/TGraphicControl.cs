/*
 * A control with no window of its own that draws through a canvas. When a paint message carries a
 * device context, WMPaint locks the canvas, binds it to that context, calls Paint so subclasses
 * can draw, then unbinds and unlocks. The constructor ties a new canvas to this control, and
 * Dispose releases mouse capture and frees the canvas once.
 */
using Elrevia.Delphi;
using Elrevia.Vcl;
using Elrevia.Vcl.Units;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using Color=System.Drawing.Color;
namespace Elrevia.Vcl
{
	[Elrevia.Delphi.TUnitName("Elrevia.Vcl.Controls")]
	public class TGraphicControl : Elrevia.Vcl.TControl
	{
		internal Elrevia.Vcl.TCanvas FCanvas;
		internal Elrevia.Vcl.TCanvas GetCanvas()
		{
			return this.FCanvas;
		}
		[Elrevia.Delphi.MessageMethod(15)]
		public virtual void WMPaint(ref Elrevia.Vcl.TWMPaint Message)
		{
			// A zero DC means no drawing happens at all.
			if (Message.DC != 0)
			{
				Canvas.Lock();
				try
				{
					Canvas.Handle = Message.DC;
					// The inner finally resets Handle to 0 even if Paint throws, so the canvas
					// never keeps the message's context afterwards.
					try
					{
						Paint();
					}
					finally { Canvas.Handle = 0; }
				}
				finally { Canvas.Unlock(); }
			}
		}
		/// <summary>
		/// Subclasses override this to draw; Canvas has a handle only while WMPaint runs.
		/// </summary>
		protected internal virtual void Paint()
		{
		}
		protected internal Elrevia.Vcl.TCanvas Canvas
		{
			get
			{
				return GetCanvas();
			}
		}
		public TGraphicControl(System.ComponentModel.Component AOwner) : base(AOwner)
		{
			FCanvas = new Elrevia.Vcl.TControlCanvas();
			((Elrevia.Vcl.TControlCanvas)FCanvas).Control = this;
		}
		public override void Dispose()
		{
			if (!Disposed_)
			{
				// Clears the shared capture control if it points at this control.
				if (object.Equals(Units.Controls.CaptureControl, this))
				{
					Elrevia.Vcl.Units.Controls.SetCaptureControl(null);
				}
				FCanvas.Free();
				base.Dispose();
				// Setting the flag after the base call makes later Dispose calls do nothing.
				Disposed_ = true;
			}
		}
		static TGraphicControl()
		{
			// Runs the Controls unit's static setup before this type is used.
			RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.Units.Controls).TypeHandle);
		}
		#pragma warning disable 0414
		[System.CLSCompliant(false), System.Runtime.InteropServices.ComVisibleAttribute(false)]
		public new class _Class : Elrevia.Vcl.TControl._Class
		{
			public static new readonly Elrevia.Vcl.TGraphicControl._Class _Class_Var;
			public _Class()
			{
				this.FInstanceTypeHandle = typeof(Elrevia.Vcl.TGraphicControl).TypeHandle;
				this.FClassParent = Elrevia.Vcl.TControl._Class._Class_Var;
			}
			static _Class()
			{
				// A single class-reference instance per type, linked to TControl's as its parent.
				_Class_Var = new Elrevia.Vcl.TGraphicControl._Class();
				RuntimeHelpers.RunClassConstructor(typeof(Elrevia.Vcl.TGraphicControl).TypeHandle);
			}
			public override object __Create(System.ComponentModel.Component AOwner)
			{
				return new Elrevia.Vcl.TGraphicControl(AOwner);
			}
		}
		#pragma warning restore 0414
	}
}
