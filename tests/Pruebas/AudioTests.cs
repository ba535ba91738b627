/*
 * Checks that music started with a volume gets a looping player at that volume, read by reflection
 * from MotorAudio's private static field musicaActual.
 */
using System.Reflection;
using Sce.PlayStation.Core.Audio;
using Xunit;

namespace Pruebas
{
	public class AudioTests
	{
		[Fact]
		public void LaMusicaConVolumenTambienSeRepite()
		{
			MotorAudio.MotorAudio.ReproducirMusica("/Application/Sonido/bombaclot.mp3", 0.5f);
			var musica = (BgmPlayer)typeof(MotorAudio.MotorAudio).GetField("musicaActual", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
			Assert.True(musica.Loop);
			Assert.Equal(0.5f, musica.Volume);
			MotorAudio.MotorAudio.DetenerMusica();
		}
	}
}
