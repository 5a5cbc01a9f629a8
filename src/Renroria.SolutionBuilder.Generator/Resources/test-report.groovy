pipeline {
    agent any
    stages {
        stage('Test Report') {
            steps {
                archiveArtifacts artifacts: 'Results/**', allowEmptyArchive: true
            }
        }
    }
}
