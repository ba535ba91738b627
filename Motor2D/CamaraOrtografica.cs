/*
 * Orthographic camera that maps world units onto a viewport of fixed pixel size. Each constructor
 * fills size, offsets and depth limits before the first RecalcularCamara, which the base position
 * setters run again on every change.
 */
using Sce.PlayStation.Core;

namespace Motor2D
{
	public class CamaraOrtografica : Camara
	{
		internal CamaraOrtografica(float Width, float Height, float Near, float Far)
		{
			ViewportHeight = Height;
			ViewportWidth = Width;
			far = Far;
			near = Near;
			RecalcularCamara();
		}

		internal CamaraOrtografica(float Width, float Height, float GameWidth, float GameHeight, float Near, float Far)
		{
			// Example: a 960x544 screen with an 800x480 game gives an 847.06x480 viewport, so
			// DesplazamientoX = (800 - 847.06) / 2 = -23.53 centres the game area and
			// DesplazamientoY stays 0.
			this.CalcularSafeArea(Width, Height, GameWidth, GameHeight, out this.ViewportWidth, out this.ViewportHeight);																
			this.DesplazamientoX = (GameWidth - this.ViewportWidth) / 2;
			this.DesplazamientoY = (GameHeight - this.ViewportHeight) / 2;

			this.far = Far;
			this.near = Near;
			RecalcularCamara();
		}

		internal override void RecalcularCamara()
		{
			// The (0,-1,0) up vector makes view Y equal camera Y minus world Y, so adding
			// ViewportHeight shows world rows y+DesplazamientoY (top) through
			// y+DesplazamientoY+ViewportHeight (bottom).
			cameraPosition = new Vector3(x + DesplazamientoX, y + DesplazamientoY + ViewportHeight, (near - 3.0f) + z);
			targetPosition = new Vector3((xObjetivo + DesplazamientoX), (yObjetivo + DesplazamientoY) + ViewportHeight, (far - 3.0f) + zObjetivo);

			var projection = Matrix4.Ortho(0.0f, ViewportWidth, 0.0f, ViewportHeight, 0.0f, 122768.0f);
			var view = Matrix4.LookAt(cameraPosition, targetPosition, new Vector3(0.0f, -1.0f, 0.0f));

			ViewProjection = projection * view * Matrix4.Identity;
			View = view;
			ViewInverse = Matrix4.Inverse(view);
		}
	}
}
