/*
 * Caches sound effects and background music by file path and tracks the players it starts, so
 * callers can play a sound by path alone. The play methods load a file into its cache on first
 * use, then create a new player from it. Effect players go into a running list, while music keeps
 * one looping player at a time. TimerLimpieza must be called regularly to dispose effect players
 * that have stopped, and the Limpiar methods dispose the cached files and empty the caches.
 */
namespace MotorAudio
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Sce.PlayStation.Core;
    using Sce.PlayStation.Core.Audio;

    public static class MotorAudio
    {
        /// <summary>
        /// Caches keyed by file path, so each file is loaded once and kept until LimpiarMusicas or
        /// LimpiarEfectos.
        /// </summary>
        static Dictionary<string, Bgm> musicas = new Dictionary<string, Bgm>();
        static Dictionary<string, Sound> efectos = new Dictionary<string, Sound>();
        /// <summary>
        /// The single looping music player, or null when no music is playing.
        /// </summary>
        static BgmPlayer musicaActual = null;

        /// <summary>
        /// Players are removed from this list only by TimerLimpieza, and only once their status is
        /// Stopped.
        /// </summary>
        static List<SoundPlayer> efectosEjecutandose = new List<SoundPlayer>();

        public static void TimerLimpieza()
        {
            if (efectosEjecutandose.Count < 1)
            {
                return;
            }

            // Copied to an array first, because removing from the list while the lazy Where query
            // still enumerates it would throw.
            SoundPlayer[] paraLimpiar = efectosEjecutandose.Where(ef => ef.Status == SoundStatus.Stopped).ToArray();
            foreach (SoundPlayer s in paraLimpiar)
            {
                s.Dispose();
                efectosEjecutandose.Remove(s);
            }
        }

        public static void CargarEfecto(string Archivo)
        {
            if (efectos.ContainsKey(Archivo))
            {
                return;
            }

            Sound s = new Sound(Archivo);
            efectos.Add(Archivo, s);
        }

        public static void CargarMusica(string Archivo)
        {
            if (musicas.ContainsKey(Archivo))
            {
                return;
            }

            Bgm m = new Bgm(Archivo);
            musicas.Add(Archivo, m);
        }

        public static void ReproducirEfecto(string Archivo)
        {
            if (!efectos.ContainsKey(Archivo))
            {
                CargarEfecto(Archivo);
            }

            // A new player is made on every call, so the same effect can overlap with itself.
            SoundPlayer p = efectos[Archivo].CreatePlayer();
            p.Play();
            efectosEjecutandose.Add(p);
        }

        public static void ReproducirEfecto(string Archivo, float Volumen, float Velocidad, float Panoramizacion)
        {
            if (!efectos.ContainsKey(Archivo))
            {
                CargarEfecto(Archivo);
            }

            SoundPlayer p = efectos[Archivo].CreatePlayer();
            p.Volume = Volumen;
            p.PlaybackRate = Velocidad;
            p.Pan = Panoramizacion;
            p.Play();
            efectosEjecutandose.Add(p);
        }

        public static void ReproducirMusica(string Archivo)
        {
            // The previous track is stopped and disposed before the new one starts, so two tracks
            // never play together.
            if (musicaActual != null)
            {
                musicaActual.Stop();
                musicaActual.Dispose();
            }
           
            if (!musicas.ContainsKey(Archivo))
            {
                CargarMusica(Archivo);
            }

            musicaActual = musicas[Archivo].CreatePlayer();
            musicaActual.Loop = true;
            musicaActual.Play();
        }

        public static void ReproducirMusica(string Archivo, float Volumen)
        {
            if (musicaActual != null)
            {
                musicaActual.Stop();
                musicaActual.Dispose();
            }
            
            if (!musicas.ContainsKey(Archivo))
            {
                CargarMusica(Archivo);
            }

            musicaActual = musicas[Archivo].CreatePlayer();
            musicaActual.Loop = true;
            musicaActual.Volume = Volumen;
            musicaActual.Play();
        }

        public static void DetenerMusica()
        {
            if (musicaActual != null)
            {
                musicaActual.Stop();
                musicaActual.Dispose();
                musicaActual = null;
            }
        }

        public static void LimpiarEfectos()
        {
            // Only stopped effect players are disposed here, and players still playing stay in the
            // running list.
            TimerLimpieza();
            foreach (KeyValuePair<string, Sound> par in efectos)
            {
                par.Value.Dispose();
            }

            // After clearing, the next play call loads the file again.
            efectos.Clear();
        }

        public static void LimpiarMusicas()
        {
            TimerLimpieza();

            if (musicaActual != null)
            {
                musicaActual.Stop();
                musicaActual.Dispose();
                musicaActual = null;
            }

            foreach (KeyValuePair<string, Bgm> par in musicas)
            {
                par.Value.Dispose();
            }

            musicas.Clear();
        }
    }
}
