/*
 * Perspective camera with a fixed 22.5-degree field of view. Constructors store viewport, aspect
 * and depth limits, then build the matrices, and the base position setters rebuild them on every
 * change.
 */
using System;
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class CamaraPerspectiva : Camara
	{

		internal CamaraPerspectiva(float Width, float Height, float Near, float Far, float AspectRatio)
		{
			ViewportHeight = Height;
			ViewportWidth = Width;
			aspect = AspectRatio;
			far = Far;
			near = Near;
			RecalcularCamara();
		}

		internal CamaraPerspectiva(float Width, float Height, float GameWidth, float GameHeight, float Near, float Far, float AspectRatio)
		{
			this.CalcularSafeArea(Width, Height, GameWidth, GameHeight,out this.ViewportWidth, out this.ViewportHeight);																
			this.DesplazamientoX = (GameWidth - this.ViewportWidth) / 2;
			this.DesplazamientoY = (GameHeight - this.ViewportHeight) / 2;
			this.aspect = AspectRatio;
			this.far = Far;
			this.near = Near;
			RecalcularCamara();
		}

		internal override void RecalcularCamara()
		{
			Matrix4 projection;
			Matrix4 view;
			
			// The factories pass aspect as screen width over height, even when a game resolution
			// is given, so the frustum follows the device shape.
			projection = Matrix4.Perspective(22.5f * (((float)Math.PI) / 180), aspect, near, far);
			// Unlike the orthographic camera, z is used as is and no ViewportHeight shift is added
			// to Y.
			cameraPosition = new Vector3(x + DesplazamientoX, y + DesplazamientoY, z);
			targetPosition = new Vector3((xObjetivo + DesplazamientoX), (yObjetivo + DesplazamientoY), zObjetivo);
			view = Matrix4.LookAt(cameraPosition, targetPosition, new Vector3(0.0f, -1.0f, 0.0f));
			
			ViewProjection = projection * view * Matrix4.Identity;
			View = view;
			ViewInverse = Matrix4.Inverse(view);
		}
	}
}
