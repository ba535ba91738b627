using Sce.PlayStation.Core;
using Sce.PlayStation.Core.Graphics;
using Sce.PlayStation.Core.Imaging;
using Sce.PlayStation.Core.Input;
using Sce.PlayStation.Core.Audio;
using Motor2D;

namespace Motor2D
{
	/// <summary>
	/// Herramienta para dibujar varios sprites con el mínimo de DrawCalls. 
	/// </summary>
	public class SpriteBatch
	{
		VertexBuffer vBuffer;
		Vector3[] vertices;
		Vector2[] uvs;
		
		Vector4[] colores;
		ushort[] indices;
		
		Textura texturaActual;
		int spriteActual;
		int spritesMaximos;
		bool aditivo,iluminado,luz;
		
		bool parametrosAsignadosLuz,parametrosAsignadosTextura;
		Texture2D texturaAsignadaLuz, texturaAsignadaTextura;
		bool primeraPasada;
		
		ShaderProgram currentShader;
		
		/// <summary>
		/// Creates a new SpriteBatch with the specified MaxSprites settings. 
		/// </summary>
		public SpriteBatch (int SpritesMaximos)
		{
			vBuffer = new VertexBuffer(4*SpritesMaximos,6*SpritesMaximos,
			                           VertexFormat.Float3,VertexFormat.Float2,VertexFormat.Float4);
			vertices = new Vector3[4*SpritesMaximos];
			uvs = new Vector2[4*SpritesMaximos];
			colores = new Vector4[4*SpritesMaximos];
			
			spritesMaximos = SpritesMaximos;
			indices = new  ushort[spritesMaximos*2*3];
			for(int i=0;i<spritesMaximos;i++)
			{
				indices[i*6] = (ushort)(i*4);
				indices[i*6+1] = (ushort)(i*4+1);
				indices[i*6+2] = (ushort)(i*4+2);
				indices[i*6+3] = (ushort)(i*4);
				indices[i*6+4] = (ushort)(i*4+2);
				indices[i*6+5] = (ushort)(i*4+3);
			}
		}
		
		/// <summary>
		/// Draws the specified sprite to the batch. 
		/// </summary>
		public void DibujarSprite(Sprite SpriteADibujar,Motor MotorRender)
		{
			if(SpriteADibujar.Visible==false)
			return;//Si el sprite no es visible, no dibujo nada

			if(texturaActual!=null)
			{
				if(texturaActual!=SpriteADibujar.textura || aditivo!=SpriteADibujar.Aditivo || 
				   iluminado!=SpriteADibujar.Iluminado||luz!=SpriteADibujar.EmisorLuz)//Si cambia la textura o el modo,mando dibujar
				DibujarBatch(MotorRender);
			}
			
			float offsetRenderOrder = 0;
		
			if(Sprite.renderedDepths.ContainsKey(SpriteADibujar.Z))
			{
				offsetRenderOrder = Sprite.renderedDepths[SpriteADibujar.Z]=Sprite.renderedDepths[SpriteADibujar.Z]+Sprite.FactorZ;
			}
			else
			{
				Sprite.renderedDepths[SpriteADibujar.Z] = offsetRenderOrder;
			}

			offsetRenderOrder += SpriteADibujar.Z*50;//otro factor para subirlo, que mientras pueda, ese fijo
			
			texturaActual = SpriteADibujar.textura;//almaceno la textura actual
			aditivo = SpriteADibujar.Aditivo;
			luz = SpriteADibujar.EmisorLuz;
			iluminado = SpriteADibujar.Iluminado;


			if(SpriteADibujar.modoTexto)
			{
				for(int i=0;i<SpriteADibujar.verticesTexto.Length;i+=4)
				{
					vertices[spriteActual*4]   =  new Vector3(){X = SpriteADibujar.verticesTexto[i].X+SpriteADibujar.X,Y=SpriteADibujar.verticesTexto[i].Y+SpriteADibujar.Y,Z=SpriteADibujar.Z+offsetRenderOrder};
					vertices[spriteActual*4+1] =  new Vector3(){X = SpriteADibujar.verticesTexto[i+1].X+SpriteADibujar.X,Y=SpriteADibujar.verticesTexto[i+1].Y+SpriteADibujar.Y,Z=SpriteADibujar.Z+offsetRenderOrder};
					vertices[spriteActual*4+2] =  new Vector3(){X = SpriteADibujar.verticesTexto[i+2].X+SpriteADibujar.X,Y=SpriteADibujar.verticesTexto[i+2].Y+SpriteADibujar.Y,Z=SpriteADibujar.Z+offsetRenderOrder};
					vertices[spriteActual*4+3] =  new Vector3(){X = SpriteADibujar.verticesTexto[i+3].X+SpriteADibujar.X,Y=SpriteADibujar.verticesTexto[i+3].Y+SpriteADibujar.Y,Z=SpriteADibujar.Z+offsetRenderOrder};
					
					uvs[spriteActual*4] =  SpriteADibujar.uvsTexto[i];
					uvs[spriteActual*4+1] =  SpriteADibujar.uvsTexto[i+1];
					uvs[spriteActual*4+2] =  SpriteADibujar.uvsTexto[i+2];
					uvs[spriteActual*4+3] =  SpriteADibujar.uvsTexto[i+3];
					
					colores[spriteActual*4] = colores[spriteActual*4+1] = colores[spriteActual*4+2] = colores[spriteActual*4+3] = SpriteADibujar.Color.color;
					
					spriteActual++;//inc. indice	
					if(spriteActual>=spritesMaximos)
					DibujarBatch(MotorRender);
				}
			}
			else
			{
				if(SpriteADibujar.Rotacion!=0)//Si no hay rotacion, se ahorra estos calculos
				{
					Vector3 centro = new Vector3(){X=SpriteADibujar.X+SpriteADibujar.Ancho/2,Y=SpriteADibujar.Y+SpriteADibujar.Alto/2,Z=0};
					Vector3 HI = new Vector3() { X=-SpriteADibujar.Ancho/2, Y=-SpriteADibujar.Alto/2, Z=SpriteADibujar.Z+offsetRenderOrder };
					Vector3 HD = new Vector3() { X=SpriteADibujar.Ancho/2, Y=-SpriteADibujar.Alto/2, Z=SpriteADibujar.Z+offsetRenderOrder };
					Vector3 BD = new Vector3() { X=SpriteADibujar.Ancho/2, Y=SpriteADibujar.Alto/2, Z=SpriteADibujar.Z+offsetRenderOrder };
					Vector3 BI = new Vector3() { X=-SpriteADibujar.Ancho/2, Y=SpriteADibujar.Alto/2, Z=SpriteADibujar.Z+offsetRenderOrder };
					
					if(SpriteADibujar.DesplazamientoRotacionX!=0 || SpriteADibujar.DesplazamientoRotacionY!=0)//Solo si hay desplazamiento de centro de rotacion
					{
						SpriteADibujar.matrizCentroRotacionInversa.TransformPoint(ref HI,out HI);
						SpriteADibujar.matrizCentroRotacionInversa.TransformPoint(ref HD,out HD);
						SpriteADibujar.matrizCentroRotacionInversa.TransformPoint(ref BD,out BD);
						SpriteADibujar.matrizCentroRotacionInversa.TransformPoint(ref BI,out BI);
					}
					
					SpriteADibujar.quatRotacion.Transform(ref HI,out HI);
					SpriteADibujar.quatRotacion.Transform(ref HD,out HD);
					SpriteADibujar.quatRotacion.Transform(ref BD,out BD);
					SpriteADibujar.quatRotacion.Transform(ref BI,out BI);
					
					
					if(SpriteADibujar.DesplazamientoRotacionX!=0  || SpriteADibujar.DesplazamientoRotacionY!=0)//Solo si hay desplazamiento de centro de rotacion
					{
						SpriteADibujar.matrizCentroRotacion.TransformPoint(ref HI,out HI);
						SpriteADibujar.matrizCentroRotacion.TransformPoint(ref HD,out HD);
						SpriteADibujar.matrizCentroRotacion.TransformPoint(ref BD,out BD);
						SpriteADibujar.matrizCentroRotacion.TransformPoint(ref BI,out BI);
					}
					
					HI = HI + centro;
					HD = HD + centro;
					BD = BD + centro;
					BI = BI + centro;
					
					vertices[spriteActual*4]   =  HI;
					vertices[spriteActual*4+1] =  HD;
					vertices[spriteActual*4+2] =  BD;
					vertices[spriteActual*4+3] =  BI;
				}
				else
				{
					vertices[spriteActual*4]   =  new Vector3(){X=SpriteADibujar.X,Y=SpriteADibujar.Y,Z = SpriteADibujar.Z+offsetRenderOrder};//HI
					vertices[spriteActual*4+1] =  new Vector3(){X=SpriteADibujar.X+SpriteADibujar.Ancho,Y=SpriteADibujar.Y,Z=SpriteADibujar.Z+offsetRenderOrder};//HD
					vertices[spriteActual*4+2] =  new Vector3(){X=SpriteADibujar.X+SpriteADibujar.Ancho,Y=SpriteADibujar.Y+SpriteADibujar.Alto,Z=SpriteADibujar.Z+offsetRenderOrder};//BD
					vertices[spriteActual*4+3] =  new Vector3(){X=SpriteADibujar.X,Y=SpriteADibujar.Y+SpriteADibujar.Alto,Z=SpriteADibujar.Z+offsetRenderOrder};//BI
				}
				
				uvs[spriteActual*4] = SpriteADibujar.UV[0];
				uvs[spriteActual*4+1] = SpriteADibujar.UV[1];
				uvs[spriteActual*4+2] = SpriteADibujar.UV[2];
				uvs[spriteActual*4+3] = SpriteADibujar.UV[3];
				
				colores[spriteActual*4] = colores[spriteActual*4+1] = colores[spriteActual*4+2] = colores[spriteActual*4+3] = SpriteADibujar.Color.color;
				
				spriteActual++;
			}
		

			if(spriteActual>=spritesMaximos)
				DibujarBatch(MotorRender);
		}
		
		void DibujarBatch(Motor MotorRender)
		{
			if(spriteActual==0)
			return;//no hay nada que dibjar
			
			vBuffer.SetVertices(0,vertices,0,0,spriteActual*4);
			vBuffer.SetVertices(1,uvs,0,0,spriteActual*4);
			vBuffer.SetVertices(2,colores,0,0,spriteActual*4);
			vBuffer.SetIndices(indices,0,0,spriteActual*2*3);

			MotorRender.Graphics.SetVertexBuffer(0,vBuffer);
			
			if(iluminado && MotorRender.mapaActivo!=null)
			{
				//tengo que cmabiar el shader a UNO CON MAPA DE LUZ
				if(currentShader!=ContenedorShaders.ShaderLightMap.ShaderInterno)
				{
					currentShader = ContenedorShaders.ShaderLightMap.ShaderInterno;
					MotorRender.Graphics.SetShaderProgram(currentShader);
				}
				
				//segundo le paso el mapa de luz, solo la primera vez
				if(parametrosAsignadosLuz==false)
				{
					MotorRender.Graphics.SetTexture(ContenedorShaders.ShaderLightMap.Uniformes["LightMap"],MotorRender.mapaActivo.tex);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["LightMapSize"],ref MotorRender.mapaActivo.tamanoMapa);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["LightMapDisplacement"],ref MotorRender.mapaActivo.posicionMapa);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["Power"],MotorRender.mapaActivo.Potencia);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["Bias"],MotorRender.mapaActivo.Bias);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["WorldViewProj"],ref MotorRender.Camara.ViewProjection);
					parametrosAsignadosLuz=true;
				}
				
				//tercero enlazo la textura correspondiente
				
				if(texturaAsignadaLuz!=texturaActual.texturaInterna)
				{
					MotorRender.Graphics.SetTexture(ContenedorShaders.ShaderLightMap.Uniformes["ColorTexture"],texturaActual.texturaInterna);
					currentShader.SetUniformValue(ContenedorShaders.ShaderLightMap.Uniformes["TexelOffset"],ref texturaActual.TexelOffset);
					texturaAsignadaLuz = texturaActual.texturaInterna;
				}
				
			}
			else
			{
				//tengo que cmabiar el shader a UNO NORMAL
				if(currentShader!=ContenedorShaders.ShaderTextura.ShaderInterno)
				{
					currentShader = ContenedorShaders.ShaderTextura.ShaderInterno;
					MotorRender.Graphics.SetShaderProgram(currentShader);
				}
				
				//segundo le paso la matriz de vista camara, solo la primera vez
				if(parametrosAsignadosTextura==false)
				{
					currentShader.SetUniformValue(ContenedorShaders.ShaderTextura.Uniformes["WorldViewProj"],ref MotorRender.Camara.ViewProjection);
					parametrosAsignadosTextura = true;
				}
				
				//tercero le paso la textura
				if(texturaAsignadaTextura!=texturaActual.texturaInterna)
				{
					MotorRender.Graphics.SetTexture(ContenedorShaders.ShaderTextura.Uniformes["ColorTexture"],texturaActual.texturaInterna);
					currentShader.SetUniformValue(ContenedorShaders.ShaderTextura.Uniformes["TexelOffset"],ref texturaActual.TexelOffset);
					texturaAsignadaTextura = texturaActual.texturaInterna;
				}
			}
			
			if(primeraPasada==false)//en la primera pasada, habilito el depth test y el blend
			{
				MotorRender.Graphics.Enable(EnableMode.DepthTest);
				MotorRender.Graphics.Disable(EnableMode.CullFace);
				MotorRender.Graphics.Enable(EnableMode.Blend);
				primeraPasada = true;
			}
			
			if(luz)//dibujamos un sprite de luz
			{
				MotorRender.Graphics.SetBlendFunc(BlendFuncMode.Add, BlendFuncFactor.DstColor, BlendFuncFactor.One);
			}
			else if(aditivo)
			{
				MotorRender.Graphics.SetBlendFunc(BlendFuncMode.Add, BlendFuncFactor.One, BlendFuncFactor.One);
			}
			else
			{
				MotorRender.Graphics.SetBlendFunc(BlendFuncMode.Add, BlendFuncFactor.SrcAlpha, BlendFuncFactor.OneMinusSrcAlpha);
			}
			
			MotorRender.Graphics.DrawArrays(DrawMode.Triangles,0,spriteActual*2*3);//dibujo los triangulos
			spriteActual = 0;
			
		}
		
		/// <summary>
		/// Finaliza el dibujado en curso de spritebatch. Opcional
		/// </summary>
		public void FinalizarDibujado(Motor MotorRender)
		{
			DibujarBatch(MotorRender);//Dibujamos los sprites actuales si hay alguno pendiente
			//hacemos los ajustes para el siguiente ciclo de dibujado, por si acaso el usuario no pinta con la misma camara
			
			parametrosAsignadosLuz = false;
			parametrosAsignadosTextura = false;
			texturaAsignadaLuz = null;
			texturaAsignadaTextura = null;
			currentShader = null;
			
			primeraPasada = false;//asi, en el proximo ciclo, primero pone el blend y el DepthTest;
		}
	}
}
