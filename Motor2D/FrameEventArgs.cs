/*
 * Carries the seconds elapsed for a frame to event handlers.
 */
using System;

namespace Motor2D
{
	public class FrameEventArgs : EventArgs
	{
		public float SegundosTranscurridos{get; set;}

	}
}
