/*
 * Carries a touch's position and its identifier to event handlers.
 */
using System;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class TouchEventArgs : EventArgs
	{
		public Vector2 Posicion{get; set;}
		public int IdToque{get; set;}
		
		
	}
}
