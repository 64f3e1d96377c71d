Imports System
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Public Class Crypt        
    Public Function Encrypt(StrInput As String) As String
        Dim BytesKey As Byte() = System.Text.Encoding.GetEncoding("big5").GetBytes(StrInput)
        Dim EasyProvider As DESCryptoServiceProvider = New DESCryptoServiceProvider()
        Dim Buffer As MemoryStream = New MemoryStream()
        ' 建立資料流
        ' 建立 DES 加密解密織                 
        ' 建立一緩衝區
        ' 密鑰：01280923
        ' 初始化向量：無慾無求
        Dim CryptoBuffer As CryptoStream = New CryptoStream(Buffer, EasyProvider.CreateEncryptor(System.Text.Encoding.GetEncoding("big5").GetBytes("01280923"), System.Text.Encoding.GetEncoding("big5").GetBytes("無慾無求")), CryptoStreamMode.Write)
        ' 建立一加密解密流
        ' 把密碼寫進資料流
        CryptoBuffer.Write(BytesKey, 0, BytesKey.Length)
        ' 確定密碼寫入才關閉資料流
        CryptoBuffer.FlushFinalBlock()
        ' 輸出為 Base64 字串
        Return System.Convert.ToBase64String(Buffer.ToArray())
    End Function
    Public Function Decrypt(StrInput As String) As String
        Try
            Dim BytesKey As Byte() = System.Convert.FromBase64String(StrInput)
            Dim EasyProvider As DESCryptoServiceProvider = New DESCryptoServiceProvider()
            Dim Buffer As MemoryStream = New MemoryStream()
            ' 建立資料流
            ' 建立 DES 加密解密織
            ' 建立一緩衝區
            ' 密鑰：01280923
            ' 初始化向量：無慾無求
            Dim CryptoBuffer As CryptoStream = New CryptoStream(Buffer, EasyProvider.CreateDecryptor(System.Text.Encoding.GetEncoding("big5").GetBytes("01280923"), System.Text.Encoding.GetEncoding("big5").GetBytes("無慾無求")), CryptoStreamMode.Write)
            ' 建立一加密解密流
            ' 把密碼寫進資料流
            CryptoBuffer.Write(BytesKey, 0, BytesKey.Length)
            ' 確定密碼寫入才關閉資料流
            CryptoBuffer.FlushFinalBlock()
            Return System.Text.Encoding.GetEncoding("big5").GetString(Buffer.ToArray())
        Catch ex As Exception
            Return Nothing ' Base64 解碼失敗，丟出例外，解密失敗！
        End Try

    End Function

End Class

Public Structure ExamArgs
    ''' <summary>
    ''' 容器:使用者編號
    ''' </summary>
    Public Shared Property UserID As String = String.Empty

    ''' <summary>
    ''' 容器:使用者名稱
    ''' </summary>
    Public Shared Property UserName As String = String.Empty

    ''' <summary>
    ''' 容器:座號
    ''' </summary>
    Public Shared Property SeatNo As String = String.Empty

    ''' <summary>
    ''' 容器:視窗模式
    ''' </summary>
    Public Shared Property WindowMode As String = String.Empty

    ''' <summary>
    ''' 容器:考卷編號
    ''' </summary>
    Public Shared Property ExamPaperNo As String = String.Empty

    ''' <summary>
    ''' 容器:考卷路徑
    ''' </summary>
    Public Shared Property ExamPaperFilePath As String = String.Empty

    ''' <summary>
    ''' 容器:設定第幾次考試
    ''' </summary>
    Public Shared Property TestNo As String = String.Empty

    ''' <summary>
    ''' 容器:考試班級
    ''' </summary>
    Public Shared Property ClassName As String = String.Empty

    ''' <summary>
    ''' 容器:考試題數
    ''' </summary>
    Public Shared Property TestRates As String = 20

    ''' <summary>
    ''' 容器:所花的考試時間
    ''' </summary>
    Public Shared Property UseExamTime As Double = 10

    ''' <summary>
    ''' 容器:考試時間
    ''' </summary>
    Public Shared Property TotalExamTime As Double = 600
    ''' <summary>
    ''' 容器:考試結束時習題存放位置
    ''' </summary>
    Public Shared Property SaveExamFilePath As String = String.Empty

    ''' <summary>
    ''' 容器:給autoit3判斷正確答案
    ''' </summary>
    Public Shared Property ExamNo As String = String.Empty

    ''' <summary>
    ''' 容器:測驗場數
    ''' </summary>
    Public Shared Property ExamPlaceNo As String = String.Empty


    ''' <summary>
    ''' 容器:測驗場數
    ''' </summary>
    Public Shared Property ExamIndex As String = String.Empty
    ''' <summary>
    ''' 容器:版本號
    ''' </summary>
    Public Shared Property SoftVersion As String = String.Empty

End Structure
